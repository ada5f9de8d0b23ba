Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' Links the source document headers listed in DsIni.Tables(0) into destination documents of
    ''' type Doc_fin and Tip_fin. For each eligible source row it opens or reuses a destination
    ''' header, writes a reference text line and copies the source's detail lines. It then marks the
    ''' source as linked with an UPDATE and deletes its row from DsIni. With Tipo_Enlace "U",
    ''' several sources can share one destination. Passes over the rows repeat while rows are
    ''' deferred through the class field Otra_Pasada. When the form has the ACEPTAR controls, its
    ''' buttons and text boxes are disabled during the run and restored before each later exit.
    ''' </summary>
    Private Sub Enlace_Doc_Tyc(ByVal Cdc_ini As String, ByVal Doc_ini As String, ByVal Tip_ini As String, ByVal Cdc_fin As String, ByVal Doc_fin As String, ByVal Tip_fin As String, ByVal Eor_Fac As String, ByVal Tipo_Enlace As String, ByVal Forma_Enlace As String, ByVal Clave_Fac As String, ByVal WImpresion As String, ByVal WRuptura As String, ByVal WDescuentos As String, ByVal Fecha As String, ByVal DsIni As DataSet, ByVal WParcial_Lin As String, ByVal WParcial_Can As String, ByVal WNum_Destino As String)
        ' These arrays hold the Enabled flags of MBot and MTxt, indexed from 1 like every loop
        ' below. The loops run to UBound minus one, so the saved states fit while UBound(MBot) is
        ' at most 101 and UBound(MTxt) at most 201.
        Dim Boton1_Estado(100) As Boolean
        Dim Texto1_Estado(200) As Boolean
        Dim I_Boto As Int16
        Dim I_Texto As Int16
        Dim Wbtn_Aceptar As Boolean = False
        Dim Pregunta_Si As Boolean = False

        ' The progress display and the disable and restore handling only run on a form that has
        ' the GENDOC1 box and the ACEPTAR and HER-SAL buttons. On such a form, PREGUNTA set to "S"
        ' turns on question mode: the run stops after the first finished destination and shows
        ' that document's data tab instead of printing.
        If Existe_Texto("GENDOC1") And Existe_Boton("ACEPTAR") And Existe_Boton("HER-SAL") Then
            Wbtn_Aceptar = True
            If Texto("PREGUNTA").Text = "S" Then
                Pregunta_Si = True
            End If
        End If

        ' These two counters count units sent to the main invoice line and to the second document
        ' in the PABTIPO "03" split. They carry over from line to line and are reset only when a
        ' new destination header is built, so the split stays proportional across the whole
        ' document.
        Dim Num_Bul_cont_i As Int16 = 0
        Dim Num_Bul_fin_i As Int16 = 0
        Dim Wporc As Double = 0
        Dim WConT As String = ""
        Dim Ruptura_Fecha As Boolean = False

        ' Num_Lin_Fac_Enl counts the source documents linked into the open destination, and
        ' Creado_Fact_Enl stays True while a destination is open. An open destination must be
        ' closed through Fin_creacion_doc_Tyc before another is started.
        Dim Num_Lin_Fac_Enl As Integer
        Dim Contador_Fac As Double
        Dim Creado_Fact_Enl As Boolean

        Dim WTip_cli_Pro As String = ""

        Dim CliNOex As Boolean
        Dim Error_Inserta As Boolean
        Dim W_Num_Contador As Double
        Dim Num_Lin_Ultimo_Des As Double
        Dim Ws1 As String
        Dim W1 As String
        Dim W3 As String
        Dim Tipo_Grabacion As String
        Dim Wmr As String
        Dim Wtd1, Wtd2, Wtd3, Wtd4, Wtd5, Wtd6, Wtd7, Wtd8, Wtd9, Wtd10, Wtd11, Wtd12, WtP1 As String
        Dim Ds As DataSet
        Dim Dsi As DataSet
        Dim DsC As DataSet
        Dim DsF As DataRow
        Dim Dr As DataRow
        Dim DrI As DataRow
        Dim DrL As DataRow
        Dim DrP As DataRow
        Dim Dt As DataTable
        Dim DrC As DataTable
        Dim Dtd As DataTable
        Dim Num_Talla As Int16
        Dim Fila As Int16
        Dim Hor As Int16
        Dim Wplinea As Boolean

        ' For the company matched by this Empresa check, sources are also split by date when the
        ' CLAVE box is empty or holds "FD". A TIC source never uses the date split.
        If Empresa("VELVIBEX") Then
            If TextoText("CLAVE") = "" Or TextoText("CLAVE") = "FD" Then
                Ruptura_Fecha = True
            Else
                Ruptura_Fecha = False
            End If
            If Doc_ini = "TIC" Then
                Ruptura_Fecha = False
            End If
        End If

        ' WImpresion "S" makes the destinations print at the end. WRuptura other than "N" adds
        ' payment method, agent and commission to the fields that split grouped sources into
        ' separate destinations.
        Dim Wpregunta_Imprimir As Boolean = False
        If WImpresion = "S" Then
            Wpregunta_Imprimir = True
        End If

        Dim Wtipo_Ruptura_Albaranes As Boolean = False
        If WRuptura <> "N" Then
            Wtipo_Ruptura_Albaranes = True
        End If

        Dim Wtipo_Enlace_Desglose_Descuentos_contado As Boolean = False
        If WDescuentos <> "N" Then
            Wtipo_Enlace_Desglose_Descuentos_contado = True
        End If

        ' This assignment sets the discount flag to True whatever WDescuentos held. As a result,
        ' changes in discount fields always split grouped destinations, and the discounts copied
        ' from the source are kept.
        Wtipo_Enlace_Desglose_Descuentos_contado = True

        ' Both a source and a destination document type are required. When either is empty,
        ' nothing is disabled or written.
        If Nada(Doc_ini, False) Or Nada(Doc_fin, False) Then
            MsgBox("Debe seleccionar un tipo de documento inicial y final", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' When DsIni is Nothing or has no tables, the whole run is skipped without any message.
        If Not DsIni Is Nothing Then
            If Not DsIni.Tables.Count = 0 Then
                ' The posting date must fall outside the periods blocked by parameter FECHDOCCLI.
                ' During an unattended task the refusal is only logged through Depura; otherwise a
                ' dialog is shown.
                If Not Fecha_Permitida(Fecha, Traduce_Campos(Par("FECHDOCCLI"), False)) Then
                    If Ejecutando_Tarea Then
                        Depura("La fecha " & Fecha & " pertenece a un período bloqueado. Parámetro FECHDOCCLI", False)
                    Else
                        MsgBox("La fecha " & Fecha & " pertenece a un período bloqueado. Parámetro FECHDOCCLI", MsgBoxStyle.Critical)
                    End If
                    Exit Sub
                End If

                ' A nonzero WParcial_Lin turns on partial mode. A nonzero WNum_Destino names an
                ' existing destination number whose header receives the new lines instead of a
                ' newly numbered one.
                Dim Wparcial_Linea As Double = Valor(WParcial_Lin)
                Dim Wparcial_Cantidad As Double = Valor(WParcial_Can)
                Dim Wnum_ulimo_destino As Double = Val(WNum_Destino)

                Dim Wparcial_Linea_Unidad As Boolean = False
                If Wparcial_Linea <> 0 Then
                    Wparcial_Linea_Unidad = True
                End If

                Dim Algun_no_enlazado As Boolean

                ' The current Enabled state of every button and text box is saved before all of
                ' them are disabled, so the exits below can put back exactly the prior state. The
                ' EOR box shows which side is being linked.
                If Wbtn_Aceptar Then
                    For I_Boto = 1 To UBound(MBot) - 1
                        Boton1_Estado(I_Boto) = MBot(I_Boto).Enabled
                    Next I_Boto
                    For I_Boto = 1 To UBound(MBot) - 1
                        MBot(I_Boto).Enabled = False
                    Next I_Boto
                    For I_Texto = 1 To UBound(MTxt) - 1
                        Texto1_Estado(I_Texto) = MTxt(I_Texto).Enabled
                    Next I_Texto
                    For I_Texto = 1 To UBound(MTxt) - 1
                        MTxt(I_Texto).Enabled = False
                    Next I_Texto
                    Me.Texto("EOR").Text = Eor_Fac
                End If

                Dim Wparcial_Albaran As Boolean = False
                If Wparcial_Linea_Unidad = True Then
                    Wparcial_Albaran = True
                End If
                Dim Wparcial_Albaran_Inicio As Boolean = False

                ' In partial mode an empty source list is an error. The controls are restored here
                ' without Rnormal, because that call is only paired with the later steps.
                If Wparcial_Albaran = True And DsIni.Tables(0).Rows.Count = 0 Then
                    MsgBox("Documento origen no encontrado o no está pendiente", MsgBoxStyle.Critical)
                    If Wbtn_Aceptar Then
                        For I_Boto = 1 To UBound(MBot) - 1
                            MBot(I_Boto).Enabled = Boton1_Estado(I_Boto)
                        Next I_Boto
                        For I_Texto = 1 To UBound(MTxt) - 1
                            MTxt(I_Texto).Enabled = Texto1_Estado(I_Texto)
                        Next I_Texto
                    End If
                    Exit Sub
                End If

                Dim Whc_Ref_Cli_Pro As String

                Dim WCTT_fin As String = ""

                ' Eor_Fac "E" picks the customer side: the CLI column prefix, the CDCTC header
                ' table and customer lookups. Any other value picks the supplier side with PRO,
                ' CDPTC and supplier lookups.
                If Eor_Fac = "E" Then
                    Whc_Ref_Cli_Pro = "CLI"
                    WCTT_fin = "CDCTC"
                    WTip_cli_Pro = "Cliente "
                Else
                    Whc_Ref_Cli_Pro = "PRO"
                    WCTT_fin = "CDPTC"
                    WTip_cli_Pro = "Proveedor "
                End If

                ' Any destination type other than "0" or "1" is treated as "0".
                If Tip_fin <> "0" And Tip_fin <> "1" Then
                    Tip_fin = "0"
                End If

                ' A single source row is always linked on its own, whatever grouping was asked
                ' for.
                If DsIni.Tables(0).Rows.Count = 1 Then
                    Tipo_Enlace = "E"
                End If

                ' These hold the first and last destination numbers created, for the main
                ' documents and for the second documents of type "1". They give the ranges passed
                ' to Imprime_doc_Tyc, and a first number still at 0 means no destination was made.
                Dim Wimpp_fin_f As String = 0
                Dim Wimpp_fin_c As String = 0
                Dim WimppD_fin_f As String = 0
                Dim WimppD_fin_c As String = 0

                Dim WDDCTC As String = ""
                Dim WDDPTC As String = ""

                ' The Cdc_ini and Cdc_fin values passed in are replaced here. Source and
                ' destination headers live in one table, and their lines share one line table
                ' (WDDCTC and WDDPTC hold the same name). Only the DOC, TIP, SER and NUM columns
                ' tell a source document from a destination.
                If Eor_Fac = "E" Then
                    Cdc_ini = "CDCTC"
                    WDDCTC = "DDCTC"
                    Cdc_fin = "CDCTC"
                    WDDPTC = "DDCTC"
                Else
                    Cdc_ini = "CDPTC"
                    WDDCTC = "DDPTC"
                    Cdc_fin = "CDPTC"
                    WDDPTC = "DDPTC"
                End If

                Dim DrCP As DataRow = New_row(WDDCTC)

                Dim WDrCP As DataRow = New_row(WDDPTC)

                Rarena()

                Dim DrCI As DataRow
                Dim Ws2 As String
                Dim Ws3 As String
                Dim Dsd As DataRow
                Dim WTnum_enlace_ini As String

                ' Each pass scans the rows not yet deleted. Example with a date split: rows A
                ' (customer 5, day 1), B (customer 5, day 2) and C (customer 7). Pass one makes a
                ' document from A and defers B. Reaching C with a deferral pending, it jumps out
                ' and closes A's document. Pass two makes a document from B and another from C,
                ' closes C's, and stops because nothing was deferred.
                Do

                    Dim Wsuma_imp_prev As Double = 0
                    ' The grouping trackers start at values no real row should carry, such as a
                    ' 1900 date and customer 0. The first eligible row of each pass therefore
                    ' always differs from them and opens a new destination.
                    Dim Wdoc_fac_ini As Date = CType("01/01/1900", Date)
                    Dim Wcli_pro_fin_ini As Double = 0
                    Dim Wdir_ent_fin_ini As Double = 0
                    Dim Wfpa_fin_ini As Double = 0
                    Dim Wser_fac_ini As String = ""
                    Dim Wfac_fin_ini As Double = 0
                    Dim Wagen_fin_ini As Double = 0
                    Dim Wcomi_fin_ini As Double = 0
                    Dim Wpab_ini As Double = 0
                    Dim Wdco_ini As Double = 0
                    Dim Wdpp_ini As Double = 0
                    Dim Wdes_ini As Double = 0
                    Dim Wsre_ini As String = ""
                    ' These are cleared at the start of every pass. A destination left open is
                    ' closed after the row loop, so no document spans two passes.
                    DsC = Nothing
                    Dsd = Nothing
                    DsF = Nothing
                    Ws3 = ""
                    WTnum_enlace_ini = ""

                    For Each DrCI In DsIni.Tables(0).Rows
                        ' The source being processed is shown in Msg1, and DoEvents lets the form
                        ' repaint during a long run.
                        If Wbtn_Aceptar Then
                            If Not DrCI.RowState = DataRowState.Deleted Then
                                Msg1.Text = "Documento origen " & DrCI("DOC" & Cdc_ini) & "-" & DrCI("TIP" & Cdc_ini) & "-" & DrCI("NUM" & Cdc_ini)
                                Mensaje_Ayuda = ""
                                iMensaje_Ayuda = 0
                                Application.DoEvents()
                            End If
                        End If
                        Dim WNoHacerlo As Boolean = False
                        Dim Wcam_col_fin_ini As Boolean

                        ' Rows deleted after being linked in an earlier pass are skipped. This is
                        ' how deferred rows are the only ones left for the next pass.
                        If Not DrCI.RowState = DataRowState.Deleted Then
                            QuitarNulos(DrCI, True, False, "")
                            With DrCI
                                ' A row is left unlinked when it is in state "Z" (with a warning),
                                ' unselected ("N" in SEL), has SRE "PM0" or "PM1", or has NRE
                                ' "DEPOSITO". It is also left unlinked when its customer or
                                ' supplier is missing or blocked, or its FAC field differs from a
                                ' non-empty Clave_Fac.
                                If DrCI("EST" & Cdc_ini) = "Z" Then
                                    MsgBox("AVISO: Documento " & DrCI("NUM" & Cdc_ini) & " en estado Z (Retenido)", MsgBoxStyle.OkOnly)
                                    WNoHacerlo = True
                                End If
                                If .Item("SEL") = "N" Then
                                    WNoHacerlo = True
                                End If
                                ' The destination series is the source's own, except on the
                                ' customer side, where parameter SER always supplies it.
                                WTnum_enlace_ini = DrCI("SER" & Cdc_ini)
                                If Eor_Fac = "E" Then
                                    WTnum_enlace_ini = Par("SER")
                                End If
                                If Not WNoHacerlo And (Cadena(DrCI("SRE" & Cdc_ini)) = "PM0" Or Cadena(DrCI("SRE" & Cdc_ini)) = "PM1") Then
                                    WNoHacerlo = True
                                End If
                                If Not WNoHacerlo Then
                                    If Eor_Fac = "E" Then
                                        ' Get_Cli and Get_Pro set CliNOex to True when the code is
                                        ' not found. Otherwise DsC holds the record whose BLQ,
                                        ' FAC, IVA and REQ fields are used later for this row.
                                        DsC = Get_Cli(CliNOex, DrCI(Whc_Ref_Cli_Pro & Cdc_ini), "*", False)
                                    Else
                                        DsC = Get_Pro(CliNOex, DrCI(Whc_Ref_Cli_Pro & Cdc_ini), "*", False)
                                    End If
                                    If CliNOex = True Then
                                        MsgBox(WTip_cli_Pro & DrCI(Whc_Ref_Cli_Pro & Cdc_ini) & " no existe", MsgBoxStyle.Critical)
                                        WNoHacerlo = True
                                    Else
                                        If DsC.Tables(0).Rows(0)("BLQ" & Whc_Ref_Cli_Pro) = "S" Then
                                            MsgBox(WTip_cli_Pro & DrCI(Whc_Ref_Cli_Pro & Cdc_ini) & " " & DsC.Tables(0).Rows(0)("NOM" & Whc_Ref_Cli_Pro) & " bloqueado", MsgBoxStyle.Critical)
                                            WNoHacerlo = True
                                        End If
                                    End If
                                End If

                                If Cadena(DrCI("NRE" & Cdc_ini)) = "DEPOSITO" Then
                                    WNoHacerlo = True
                                End If
                                If Not WNoHacerlo Then
                                    If Not Nada(Clave_Fac, False) Then
                                        If Cadena(DsC.Tables(0).Rows(0)("FAC" & Whc_Ref_Cli_Pro) <> Clave_Fac) Then
                                            WNoHacerlo = True
                                        End If
                                    End If
                                End If

                                If Not WNoHacerlo Then
                                    ' In "U" mode, Wcam_col_fin_ini becomes True when this row
                                    ' differs from the open destination in a field that forces a
                                    ' split: customer, series, payment terms, discounts, date, or
                                    ' agent and commission, depending on the flags set above.
                                    If Tipo_Enlace = "U" Then
                                        Wcam_col_fin_ini = False
                                        If Wtipo_Ruptura_Albaranes Or Wtipo_Enlace_Desglose_Descuentos_contado Or Ruptura_Fecha Then
                                            If Ruptura_Fecha And Wdoc_fac_ini <> DrCI("FEC" & Cdc_ini) Then
                                                Wcam_col_fin_ini = True
                                            End If
                                            If Wtipo_Enlace_Desglose_Descuentos_contado And (Wcli_pro_fin_ini <> DrCI(Whc_Ref_Cli_Pro & Cdc_ini) Or Wser_fac_ini <> Cadena(DrCI("SER" & Cdc_ini)) Or Wpab_ini <> Valor(DrCI("PAB" & Cdc_ini)) Or Wdco_ini <> Valor(DrCI("DCO" & Cdc_ini)) Or Wdpp_ini <> Valor(DrCI("DPP" & Cdc_ini)) Or Wdes_ini <> Valor(DrCI("DES" & Cdc_ini))) Then
                                                Wcam_col_fin_ini = True
                                            End If
                                            If Wtipo_Ruptura_Albaranes And (Wcli_pro_fin_ini <> DrCI(Whc_Ref_Cli_Pro & Cdc_ini) Or Wser_fac_ini <> Cadena(DrCI("SER" & Cdc_ini)) Or Wfpa_fin_ini <> Valor(DrCI("FPA" & Cdc_ini)) Or Wagen_fin_ini <> Valor(DrCI("AGE" & Cdc_ini)) Or Wcomi_fin_ini <> Valor(DrCI("COM" & Cdc_ini))) Then
                                                Wcam_col_fin_ini = True
                                            End If
                                        Else
                                            If Wcli_pro_fin_ini <> DrCI(Whc_Ref_Cli_Pro & Cdc_ini) Then
                                                Wcam_col_fin_ini = True
                                            End If
                                        End If
                                        ' While a deferral is pending and the customer changes,
                                        ' the current For Each is abandoned unless grouping is by
                                        ' SRE. The open destination is then closed at Siguiente
                                        ' and a new pass starts, so the deferred rows of the
                                        ' previous customer are handled before moving on.
                                        If Forma_Enlace <> "SRE" And (Otra_Pasada And Wcli_pro_fin_ini <> DrCI(Whc_Ref_Cli_Pro & Cdc_ini)) Then
                                            GoTo Siguiente
                                        End If
                                        ' A row of the same customer that needs a split is
                                        ' deferred. It is left undeleted for the next pass, and
                                        ' Otra_Pasada asks the Do loop to run again.
                                        If Wcam_col_fin_ini And Wcli_pro_fin_ini = DrCI(Whc_Ref_Cli_Pro & Cdc_ini) Then
                                            Otra_Pasada = True
                                            WNoHacerlo = True
                                        End If
                                    End If
                                End If

                                Dim Encontrado_Enlace_Unico As Boolean = False

                                If WNoHacerlo = False Then
                                    If Tipo_Enlace = "U" Then
                                        ' A new destination starts on a split, on a customer
                                        ' change when grouping by CLI, on a customer or delivery
                                        ' address change when grouping by DIR, or on an SRE change
                                        ' when grouping by SRE. This row's values then become the
                                        ' reference that the following rows are compared with.
                                        If Wcam_col_fin_ini Or (Forma_Enlace = "CLI" And Wcli_pro_fin_ini <> DrCI(Whc_Ref_Cli_Pro & Cdc_ini)) Or (Forma_Enlace = "DIR" And (Wcli_pro_fin_ini <> DrCI(Whc_Ref_Cli_Pro & Cdc_ini) Or Wdir_ent_fin_ini <> Valor(DrCI("DIE" & Cdc_ini)))) Or (Forma_Enlace = "SRE" And Wsre_ini <> Cadena(DrCI("SRE" & Cdc_ini))) Then
                                            Wdoc_fac_ini = DrCI("FEC" & Cdc_ini)
                                            Wcli_pro_fin_ini = DrCI(Whc_Ref_Cli_Pro & Cdc_ini)
                                            Wdir_ent_fin_ini = Valor(DrCI("DIE" & Cdc_ini))
                                            Wser_fac_ini = Cadena(DrCI("SER" & Cdc_ini))
                                            Wfpa_fin_ini = Valor(DrCI("FPA" & Cdc_ini))
                                            Wagen_fin_ini = Valor(DrCI("AGE" & Cdc_ini))
                                            Wcomi_fin_ini = Valor(DrCI("COM" & Cdc_ini))
                                            Wpab_ini = Valor(DrCI("PAB" & Cdc_ini))
                                            Wdco_ini = Valor(DrCI("DCO" & Cdc_ini))
                                            Wdpp_ini = Valor(DrCI("DPP" & Cdc_ini))
                                            Wdes_ini = Valor(DrCI("DES" & Cdc_ini))
                                            Wsre_ini = Cadena(DrCI("SRE" & Cdc_ini))
                                            Wfac_fin_ini = CDbl(DrCI("NUM" & Cdc_ini))
                                            Encontrado_Enlace_Unico = True

                                        End If
                                    Else
                                        ' Outside "U" mode every eligible row gets a destination
                                        ' of its own.
                                        Encontrado_Enlace_Unico = True
                                    End If

                                    If Encontrado_Enlace_Unico Then

                                        ' Before a new destination is opened, the previous one is
                                        ' closed. Contador_Fac is -1 when it took several sources
                                        ' and the single source number otherwise. The accumulated
                                        ' IMPOP total goes with the main document only.
                                        If Creado_Fact_Enl Then
                                            If Num_Lin_Fac_Enl > 1 Then
                                                Contador_Fac = -1
                                            Else
                                                Contador_Fac = Ws3
                                            End If
                                            ' The main invoice is closed only when it was
                                            ' inserted, that is, unless PAB is 100. The second
                                            ' document DsF is closed whenever Nada finds a value
                                            ' in PAB.
                                            If Not (Doc_fin = "FAC" And Valor(Dsd("PAB" & Cdc_fin)) = 100) Then
                                                Dsd = Fin_creacion_doc_Tyc(Eor_Fac, WCTT_fin, Dsd.Table.Rows(0)("DOC" & Cdc_fin), Dsd.Table.Rows(0)("TIP" & Cdc_fin), Dsd.Table.Rows(0)("SER" & Cdc_fin), Dsd.Table.Rows(0)("NUM" & Cdc_fin), Contador_Fac, Wsuma_imp_prev)
                                            End If

                                            If Doc_fin = "FAC" And Not Nada(Dsd("PAB" & Cdc_fin), True) Then
                                                DsF = Fin_creacion_doc_Tyc(Eor_Fac, WCTT_fin, DsF.Table.Rows(0)("DOC" & Cdc_fin), DsF.Table.Rows(0)("TIP" & Cdc_fin), DsF.Table.Rows(0)("SER" & Cdc_fin), DsF.Table.Rows(0)("NUM" & Cdc_fin), Contador_Fac, 0)
                                            End If

                                            Creado_Fact_Enl = False

                                            Wsuma_imp_prev = 0
                                            ' In question mode only the first finished destination
                                            ' is produced. Control jumps to Accept to show it.
                                            If Pregunta_Si Then
                                                GoTo Accept
                                            End If
                                        End If

                                        ' Partial append: the existing destination header is read
                                        ' back, its customer or supplier must match this source,
                                        ' and new lines continue after its highest LIN value.
                                        If (Wparcial_Albaran Or Wparcial_Albaran_Inicio) And Not Wnum_ulimo_destino = 0 Then

                                            Ds = Get_Cab(CliNOex, Doc_fin, Tip_fin, Wnum_ulimo_destino, Eor_Fac, "*", False)

                                            If CliNOex = False Then
                                                If Wparcial_Albaran AndAlso Ds.Tables(0).Rows(0)(Whc_Ref_Cli_Pro & Cdc_fin) <> DrCI(Whc_Ref_Cli_Pro & Cdc_ini) Then
                                                    MsgBox("AVISO: El " & WTip_cli_Pro & " no coincide. No se puede realizar el enlace parcial.", MsgBoxStyle.Critical)
                                                    If Wbtn_Aceptar Then
                                                        Rnormal()
                                                        For I_Boto = 1 To UBound(MBot) - 1
                                                            MBot(I_Boto).Enabled = Boton1_Estado(I_Boto)
                                                        Next I_Boto
                                                        For I_Texto = 1 To UBound(MTxt) - 1
                                                            MTxt(I_Texto).Enabled = Texto1_Estado(I_Texto)
                                                        Next I_Texto
                                                    End If
                                                    Exit Sub
                                                Else
                                                    Dsd = Ds.Tables(0).Rows(0)
                                                    ' The highest LIN is read from the destination's own
                                                    ' lines. When it comes back empty, numbering
                                                    ' restarts at 0, so the first added line is 10.
                                                    Ws2 = Sql_Sel_Dr("SELECT MAX (LIN" & WDDPTC & ") FROM " & WDDPTC & " WHERE DOC" & WDDPTC & " = '" & Dsd("DOC" & Cdc_fin) & "' AND " & "TIP" & WDDPTC & " = '" & Dsd("TIP" & Cdc_fin) & "' AND " & "NUM" & WDDPTC & " = " & Dsd("NUM" & Cdc_fin), "")
                                                    If Not Nada(Ws2, True) Then
                                                        Num_Lin_Ultimo_Des = Valor(Ws2)
                                                    Else
                                                        Num_Lin_Ultimo_Des = 0
                                                    End If
                                                End If
                                            Else
                                                If Wbtn_Aceptar Then
                                                    Rnormal()
                                                    For I_Boto = 1 To UBound(MBot) - 1
                                                        MBot(I_Boto).Enabled = Boton1_Estado(I_Boto)
                                                    Next I_Boto
                                                    For I_Texto = 1 To UBound(MTxt) - 1
                                                        MTxt(I_Texto).Enabled = Texto1_Estado(I_Texto)
                                                    Next I_Texto
                                                End If
                                                MsgBox("AVISO: Documento destino no encontrado. No se puede realizar el enlace parcial.", MsgBoxStyle.Critical)
                                                Exit Sub
                                            End If
                                        Else

                                            ' A fresh destination header starts as a copy of the
                                            ' source header. The NRE values ABIERTO, CERRADO and
                                            ' ENVIADO are not carried over.
                                            Dsd = Copy_Row(DrCI, Cdc_ini, Cdc_fin)

                                            'NRE FINAL
                                            If Cadena(Dsd("NRE" & Cdc_fin)) = "ABIERTO" Or Cadena(Dsd("NRE" & Cdc_fin)) = "CERRADO" Or Cadena(Dsd("NRE" & Cdc_fin)) = "ENVIADO" Then
                                                Dsd("NRE" & Cdc_fin) = ""
                                            End If

                                            Dsd("DOC" & Cdc_fin) = Doc_fin
                                            Dsd("TIP" & Cdc_fin) = Tip_fin
                                            Dsd("SER" & Cdc_fin) = WTnum_enlace_ini

                                            ' A TIC destination always takes series "T" and till
                                            ' 1.
                                            If Dsd("DOC" & Cdc_fin) = "TIC" Then
                                                Dsd("SER" & Cdc_fin) = "T"
                                                Dsd("CAJ" & Cdc_fin) = 1
                                            End If
                                            Dsd("HOR" & Cdc_fin) = Hora()

                                            Num_Bul_cont_i = 0
                                            Num_Bul_fin_i = 0

                                            ' A source with PAB 100 gets no number here. Its
                                            ' content goes only to the second document created
                                            ' below.
                                            If Not Wpab_ini = 100 Then

' Invoices draw their number from a series counter, keyed by side, type and series. On the
' supplier side, parameter CYG "S" uses fixed counters instead, with one for type "1". TIC draws
' from the till counter, and any other type takes the highest existing NUM plus one.
GeneraC:
                                                If Dsd("DOC" & Cdc_fin) = "FAC" Then

                                                    If Eor_Fac = "E" Then
                                                        WConT = "SERIE-FAC" & Dsd("TIP" & Cdc_fin) & "-" & Dsd("SER" & Cdc_fin)
                                                        W_Num_Contador = Contador_Acu(CliNOex, "", "G", 0, "", "", "", "", "", WConT, "")
                                                    Else
                                                        If Par("CYG") = "S" Then
                                                            If Dsd("TIP" & Cdc_fin) = "1" Then 'Factura Proveedor Rectificativa (Abono)
                                                                W_Num_Contador = Contador_Acu(CliNOex, "", "G", 14, "", "", "", "", "", "", "")
                                                            Else
                                                                W_Num_Contador = Contador_Acu(CliNOex, "", "G", 4, "", "", "", "", "", "", "")
                                                            End If
                                                        Else
                                                            WConT = "SERIE-FAR" & Dsd("TIP" & Cdc_fin) & "-" & Dsd("SER" & Cdc_fin)
                                                            W_Num_Contador = Contador_Acu(CliNOex, "", "G", 0, "", "", "", "", "", WConT, "")
                                                        End If
                                                    End If
                                                    ' A counter that returns 0 stops the whole run. The
                                                    ' controls are restored and the user is asked to set
                                                    ' the numbering.
                                                    If W_Num_Contador = 0 Then
                                                        If Wbtn_Aceptar Then
                                                            Rnormal()
                                                            For I_Boto = 1 To UBound(MBot) - 1
                                                                MBot(I_Boto).Enabled = Boton1_Estado(I_Boto)
                                                            Next I_Boto
                                                            For I_Texto = 1 To UBound(MTxt) - 1
                                                                MTxt(I_Texto).Enabled = Texto1_Estado(I_Texto)
                                                            Next I_Texto
                                                        End If
                                                        MsgBox("El contador " & WConT & " está a cero. Indique una numeración")
                                                        Exit Sub
                                                    End If
                                                Else
                                                    If Dsd("DOC" & Cdc_fin) = "TIC" Then
                                                        W_Num_Contador = Contador_Acu(CliNOex, "", "G", 2, "", "", "", "", "", "SERIE-CDCTC-T", Glo_Caja)
                                                    Else
                                                        ' Example: if the highest existing number for this
                                                        ' DOC, TIP and SER is 57, the new document is
                                                        ' numbered 58.
                                                        W_Num_Contador = Max_Campo(Cdc_fin, "NUM" & Cdc_fin, "DOC" & Cdc_fin & " = '" & Cadena(Dsd("DOC" & Cdc_fin)) & "' AND TIP" & Cdc_fin & " = '" & Cadena(Dsd("TIP" & Cdc_fin)) & "' AND SER" & Cdc_fin & " = '" & Cadena(Dsd("SER" & Cdc_fin)) & "'", "")
                                                        W_Num_Contador += 1
                                                    End If
                                                End If

                                                ' When a header already exists with the drawn
                                                ' number, numbering is repeated until Existe_Cab_Tyc
                                                ' finds the number free.
                                                If Existe_Cab_Tyc(Doc_fin, Tip_fin, WTnum_enlace_ini, W_Num_Contador, Eor_Fac) Then
                                                    GoTo GeneraC
                                                End If
                                            Else
                                                'Es 100, no toca activar enlace
                                                W_Num_Contador = 0
                                            End If

                                            Dsd("NUM" & Cdc_fin) = W_Num_Contador

                                            ' VD0 to VD2 record the source document's DOC, TIP and
                                            ' SER on the new header, and the VA fields are
                                            ' blanked.
                                            Dsd("VD0" & Cdc_fin) = DrCI("DOC" & Cdc_ini)
                                            Dsd("VD1" & Cdc_fin) = DrCI("TIP" & Cdc_ini)
                                            Dsd("VD2" & Cdc_fin) = DrCI("SER" & Cdc_ini)
                                            Dsd("VD3" & Cdc_fin) = 0
                                            Num_Lin_Fac_Enl = 0
                                            Dsd("VA0" & Cdc_fin) = " "
                                            Dsd("VA1" & Cdc_fin) = " "
                                            Dsd("VA2" & Cdc_fin) = " "
                                            Dsd("VA3" & Cdc_fin) = 0

                                            'Nuevo parámetro campos que se transfieren, si se marca esta opción no se transfiere información que no sea común
                                            'para que no de problemas en la contabilidad
                                            'Si se inserta la desc.a.pp no lo calcula porque lo inserta revisado
                                            Dsd("EMP" & Cdc_fin) = Glo_Usu
                                            If Wtipo_Enlace_Desglose_Descuentos_contado = False Then
                                                Dsd("DCO" & Cdc_fin) = 0
                                                Dsd("DPP" & Cdc_fin) = 0
                                                Dsd("DES" & Cdc_fin) = 0
                                            End If

                                            ' Turning type "0" into type "1" clears IVA and REQ,
                                            ' except for the company matched by this Empresa
                                            ' check. Turning "1" into "0" takes them again from
                                            ' the customer or supplier record.
                                            If Tip_ini = "0" And Tip_fin = "1" Then
                                                If Not Empresa("NORRALIN") Then ' Para que no cambie el IVA
                                                    Dsd("IVA" & Cdc_fin) = "N"
                                                    Dsd("REQ" & Cdc_fin) = "N"
                                                End If
                                            End If

                                            'Abono
                                            If Tip_ini = "1" And Tip_fin = "0" Then
                                                Dsd("IVA" & Cdc_fin) = DsC.Tables(0).Rows(0)("IVA" & Whc_Ref_Cli_Pro)
                                                Dsd("REQ" & Cdc_fin) = DsC.Tables(0).Rows(0)("REQ" & Whc_Ref_Cli_Pro)
                                            End If

                                            ' The header takes the run's date. The exception is
                                            ' the date-split case for the Empresa-checked company,
                                            ' where a customer ALB to FAC link keeps the source
                                            ' date that grouped it.
                                            If Not (Empresa("VELVIBEX") And Ruptura_Fecha And Doc_ini = "ALB" And Doc_fin = "FAC" And Eor_Fac = "E") Then
                                                Dsd("FEC" & Cdc_fin) = Fecha
                                            End If

                                            ' A new ALB header is created in state "Z", which the
                                            ' checks above skip when linking. Every other type
                                            ' starts in state "P".
                                            If Dsd("DOC" & Cdc_fin) = "ALB" Then
                                                Dsd("EST" & Cdc_fin) = "Z"
                                            Else
                                                Dsd("EST" & Cdc_fin) = "P"
                                            End If

                                            ' For customer ALB destinations, FEE copies FEC unless
                                            ' parameter ENLDOCFEE is "N".
                                            If Eor_Fac = "E" And Doc_fin = "ALB" Then
                                                If Not (Eor_Fac = "E" And Par("ENLDOCFEE") = "N") Then
                                                    Dsd("FEE" & Cdc_fin) = Dsd("FEC" & Cdc_fin)
                                                End If
                                            End If

                                            ' FEV is never left before FEC. Example: with FEV on
                                            ' the 3rd and FEC on the 5th, DateDiff gives 2 and FEV
                                            ' becomes the 5th. A missing or invalid FEV is also
                                            ' set to FEC.
                                            If Not IsDate(Dsd("FEV" & Cdc_fin)) Then
                                                Dsd("FEV" & Cdc_fin) = Dsd("FEC" & Cdc_fin)
                                            Else
                                                If DateDiff(DateInterval.Day, CType(Dsd("FEV" & Cdc_fin), Date), CType(Dsd("FEC" & Cdc_fin), Date)) > 0 Then
                                                    Dsd("FEV" & Cdc_fin) = Dsd("FEC" & Cdc_fin)
                                                End If
                                            End If

                                            ' Partial mode takes SRE and NBU from its own boxes.
                                            ' Otherwise, outside question mode, any of the
                                            ' optional ENL boxes present on the form override
                                            ' header fields. SREENL wins over SREDOCUM when both
                                            ' exist, and ENVENL also looks up the ENV name for
                                            ' FME.
                                            If Wparcial_Linea_Unidad Then
                                                If Existe_Texto("SREPARCIAL") Then
                                                    Dsd("SRE" & Cdc_fin) = Texto("SREPARCIAL").Text
                                                End If
                                                If Existe_Texto("NBUPARCIAL") Then
                                                    Dsd("NBU" & Cdc_fin) = Valor_00(Texto("NBUPARCIAL").Text)
                                                End If
                                            Else
                                                If Not Pregunta_Si Then
                                                    If Existe_Texto("SREDOCUM") Then
                                                        Dsd("SRE" & Cdc_fin) = Texto("SREDOCUM").Text
                                                    End If
                                                    If Existe_Texto("SREENL") Then
                                                        Dsd("SRE" & Cdc_fin) = Texto("SREENL").Text
                                                    End If
                                                    If Existe_Texto("NREENL") Then
                                                        Dsd("NRE" & Cdc_fin) = Texto("NREENL").Text
                                                    End If
                                                    If Existe_Texto("FECENL") Then
                                                        Dsd("FEC" & Cdc_fin) = Texto("FECENL").Text
                                                    End If
                                                    If Existe_Texto("NBUENL") Then
                                                        Dsd("NBU" & Cdc_fin) = Valor_00(Texto("NBUENL").Text)
                                                    End If
                                                    If Existe_Texto("ENVENL") Then
                                                        Dsd("ENV" & Cdc_fin) = Texto("ENVENL").Text
                                                        Dim WsqlEnv As String = "SELECT * FROM ENV WHERE CODENV = '" & Replace(Cadena(Dsd("ENV" & Cdc_fin)), "'", "''") & "'"
                                                        Ds = Sel(WsqlEnv, "", "", False, False, "", "", False)
                                                        If Ds.Tables(0).Rows.Count > 0 Then
                                                            Dsd("FME" & Cdc_fin) = Ds.Tables(0).Rows(0)("NOMENV")
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' The first destination number is kept once; the last
                                            ' one is updated on every header.
                                            If Wimpp_fin_f = 0 Then
                                                Wimpp_fin_f = Dsd("NUM" & Cdc_fin)
                                            End If
                                            Wimpp_fin_c = Dsd("NUM" & Cdc_fin)

                                            ' The header is inserted only when it is new, never in
                                            ' partial append. An invoice with PAB 100 is not
                                            ' inserted, because its whole value goes to the second
                                            ' document.
                                            If Not ((Wparcial_Albaran Or Wparcial_Albaran_Inicio) And Not Wnum_ulimo_destino = 0) Then

                                                If Not (Doc_fin = "FAC" And Valor(Dsd("PAB" & Cdc_fin)) = 100) Then
                                                    Inserta(Cdc_fin, Dsd, Error_Inserta)
                                                End If

                                                ' An invoice with a PAB value gets a second document
                                                ' of type "1": a copy of the header with IVA and REQ
                                                ' "N", NRE pointing to the main invoice number,
                                                ' IMPOP 0 and payment method 1. Its lines receive
                                                ' the PAB share of each line.
                                                If Doc_fin = "FAC" And Not Nada(Dsd("PAB" & Cdc_fin), True) Then
                                                    DsF = Copy_Row(Dsd, Cdc_fin, Cdc_fin)
                                                    DsF("TIP" & Cdc_fin) = "1"
                                                    DsF("IVA" & Cdc_fin) = "N"
                                                    DsF("REQ" & Cdc_fin) = "N"
                                                    DsF("NRE" & Cdc_fin) = Dsd("NUM" & Cdc_fin)
                                                    DsF("IMPOP" & Cdc_fin) = 0
' The second document's number comes from its own type "1" series counter and is retried until
' free. A zero counter closes the already inserted main invoice, restores the controls and stops.
GeneraF:
                                                    If Doc_fin = "FAC" Then
                                                        If Eor_Fac = "E" Then
                                                            W_Num_Contador = Contador_Acu(CliNOex, "", "G", 0, "", "", "", "", "", "SERIE-FAC" & DsF("TIP" & Cdc_fin) & "-" & DsF("SER" & Cdc_fin), "")
                                                        Else
                                                            W_Num_Contador = Contador_Acu(CliNOex, "", "G", 0, "", "", "", "", "", "SERIE-FAR" & DsF("TIP" & Cdc_fin) & "-" & DsF("SER" & Cdc_fin), "")
                                                        End If
                                                        If W_Num_Contador = 0 Then
                                                            If Not Error_Inserta And Valor(Dsd("PAB" & Cdc_fin)) <> 100 Then
                                                                Fin_creacion_doc_Tyc(Eor_Fac, WCTT_fin, Dsd("DOC" & Cdc_fin), Dsd("TIP" & Cdc_fin), Dsd("SER" & Cdc_fin), Dsd("NUM" & Cdc_fin), 0, 0)
                                                            End If
                                                            If Wbtn_Aceptar Then
                                                                Rnormal()
                                                                For I_Boto = 1 To UBound(MBot) - 1
                                                                    MBot(I_Boto).Enabled = Boton1_Estado(I_Boto)
                                                                Next I_Boto
                                                                For I_Texto = 1 To UBound(MTxt) - 1
                                                                    MTxt(I_Texto).Enabled = Texto1_Estado(I_Texto)
                                                                Next I_Texto
                                                            End If
                                                            MsgBox("AVISO: El contador es 0. Indique el valor del contador")
                                                            Exit Sub
                                                        End If
                                                    Else
                                                        W_Num_Contador = Max_Campo(Cdc_fin, "NUM" & Cdc_fin, "DOC" & WCTT_fin & " = '" & Cadena(DsF("DOC" & Cdc_fin)) & "' AND TIP" & WCTT_fin & " = '" & Cadena(DsF("TIP" & Cdc_fin)) & "' AND SER" & WCTT_fin & " = '" & Cadena(DsF("SER" & Cdc_fin)) & "'", "")
                                                        W_Num_Contador += 1
                                                    End If
                                                    If Existe_Cab_Tyc(Doc_fin, "1", WTnum_enlace_ini, W_Num_Contador, Eor_Fac) Then
                                                        GoTo GeneraF
                                                    End If

                                                    DsF("FPA" & Cdc_fin) = 1
                                                    DsF("NUM" & Cdc_fin) = W_Num_Contador

                                                    Inserta(Cdc_fin, DsF, Error_Inserta)
                                                    If WimppD_fin_f = 0 Then
                                                        WimppD_fin_f = DsF("NUM" & Cdc_fin)
                                                    End If
                                                    WimppD_fin_c = DsF("NUM" & Cdc_fin)
                                                End If
                                            End If


                                            ' Line numbering restarts for every new header but
                                            ' continues from the value read back in partial
                                            ' append.
                                            If Not ((Wparcial_Albaran Or Wparcial_Albaran_Inicio) And Not Wnum_ulimo_destino = 0) Then
                                                Num_Lin_Ultimo_Des = 0
                                            End If

                                        End If
                                    End If

                                    Creado_Fact_Enl = True

                                    ' The values written back to the source (VA0 to VA3) and shown
                                    ' on screen come from the main destination. When only the
                                    ' second document exists (invoice with PAB 100), they come
                                    ' from DsF instead.
                                    If Not (Doc_fin = "FAC" And Valor(Dsd("PAB" & Cdc_fin)) = 100) Then

                                        Wtd1 = formato(Dsd("DOC" & Cdc_fin), "", 3)
                                        Wtd2 = formato(Dsd("TIP" & Cdc_fin), "", 1)
                                        Wtd3 = formato(Dsd("SER" & Cdc_fin), "", 3)
                                        Wtd4 = formato(Dsd("NUM" & Cdc_fin), "0000000", 0)
                                        Wtd5 = Dsd("FPA" & Cdc_fin)
                                        Wtd6 = Dsd("FEC" & Cdc_fin)
                                        Wtd7 = Dsd(Whc_Ref_Cli_Pro & Cdc_fin)
                                        Wtd8 = Cadena(Dsd("SRE" & Cdc_fin))
                                        Wtd9 = Valor(Dsd("DIE" & Cdc_fin))
                                        Wtd10 = Cadena(Dsd("FME" & Cdc_fin))
                                        Wtd11 = Valor(Dsd("NBU" & Cdc_fin))
                                        Wtd12 = Valor(Dsd("AGE" & Cdc_fin))
                                        WtP1 = Dsd("NUM" & Cdc_fin)

                                    Else

                                        Wtd1 = formato(DsF("DOC" & Cdc_fin), "", 3)
                                        Wtd2 = formato(DsF("TIP" & Cdc_fin), "", 1)
                                        Wtd3 = formato(DsF("SER" & Cdc_fin), "", 3)
                                        Wtd4 = formato(DsF("NUM" & Cdc_fin), "0000000", 0)
                                        Wtd5 = DsF("FPA" & Cdc_fin)
                                        Wtd6 = DsF("FEC" & Cdc_fin)
                                        Wtd7 = DsF(Whc_Ref_Cli_Pro & Cdc_fin)
                                        Wtd8 = Cadena(DsF("SRE" & Cdc_fin))
                                        Wtd9 = Valor(DsF("DIE" & Cdc_fin))
                                        Wtd10 = Cadena(DsF("FME" & Cdc_fin))
                                        Wtd11 = Valor(DsF("NBU" & Cdc_fin))
                                        Wtd12 = Valor(DsF("AGE" & Cdc_fin))
                                        WtP1 = DsF("NUM" & Cdc_fin)

                                    End If

                                    ' GENDOC1 and GENDOC2 show the current source and destination
                                    ' numbers, padded to seven digits.
                                    If Wbtn_Aceptar Then
                                        Texto("GENDOC1").Text = formato(Str(DrCI("NUM" & Cdc_ini)), "0000000", 0)
                                        Texto("GENDOC2").Text = formato(Str(Dsd("NUM" & Cdc_fin)), "0000000", 0)
                                        Application.DoEvents()
                                    End If


                                    ' The IMPOP of each source whose SUMAP is "S" is summed, and
                                    ' the total is passed to Fin_creacion_doc_Tyc when the
                                    ' destination is closed.
                                    If Cadena(DrCI("SUMAP" & Cdc_ini)) = "S" Then
                                        Wsuma_imp_prev += Valor_00(DrCI("IMPOP" & Cdc_ini))
                                    End If

                                    Num_Lin_Fac_Enl += 1
                                    Ws1 = ""
                                    ' The reference text names the source. Here it is a
                                    ' four-character label from the TXT parameters, the
                                    ' seven-digit number, two spaces, the date and, on the
                                    ' customer side, the delivery address description from DIE.
                                    If Empresa("VELVIBEX") Then
                                        Select Case Doc_ini
                                            Case "PRE"
                                                Ws1 = Ws1 & formato(Par("TXTPRE" & Whc_Ref_Cli_Pro), "", 4)
                                            Case "PED"
                                                Ws1 = Ws1 & formato(Par("TXTPED" & Whc_Ref_Cli_Pro), "", 4)
                                            Case "ALB"
                                                Ws1 = Ws1 & formato(Par("TXTALB" & Whc_Ref_Cli_Pro), "", 4)
                                            Case "FAC"
                                                Ws1 = Ws1 & formato(Par("TXTFAC" & Whc_Ref_Cli_Pro), "", 4)
                                            Case Else
                                                Select Case Mid(Doc_ini, 1, 2)
                                                    Case "PR"
                                                        Ws1 = Ws1 & formato(Par("TXTPRE" & Whc_Ref_Cli_Pro), "", 4)
                                                    Case "PE"
                                                        Ws1 = Ws1 & formato(Par("TXTPED" & Whc_Ref_Cli_Pro), "", 4)
                                                    Case "AL"
                                                        Ws1 = Ws1 & formato(Par("TXTALB" & Whc_Ref_Cli_Pro), "", 4)
                                                    Case "FA"
                                                        Ws1 = Ws1 & formato(Par("TXTFAC" & Whc_Ref_Cli_Pro), "", 4)
                                                End Select
                                        End Select
                                        Ws1 = Ws1 & formato(Str(DrCI("NUM" & Cdc_ini)), "0000000", 0)
                                        Ws1 = Ws1 & "  "
                                        Ws1 = Ws1 & mk_fec(DrCI("FEC" & Cdc_ini))
                                        If Eor_Fac = "E" Then
                                            Ds = Sel("SELECT DESDIE FROM DIE WHERE CLIDIE = " & DrCI(Whc_Ref_Cli_Pro & Cdc_ini) & " AND CODDIE = " & DrCI("DIE" & Cdc_ini), "", "", False, False, "", "", False)
                                            If Ds.Tables(0).Rows.Count > 0 Then
                                                Ws1 = Ws1 & " " & Cadena(Ds.Tables(0).Rows(0)("DESDIE")) & " "
                                            End If
                                        End If
                                    Else
                                        ' In the general form the text is framed by asterisks,
                                        ' with a ten-character label from the TXT parameters.
                                        ' Unlisted types are matched on their first two letters,
                                        ' and an unmatched type gets no label.
                                        Ws1 = Ws1 & "****** N/"
                                        Select Case Doc_ini
                                            Case "PRE"
                                                Ws1 = Ws1 & formato(Par("TXTPRE" & Whc_Ref_Cli_Pro), "", 10)
                                            Case "PED"
                                                Ws1 = Ws1 & formato(Par("TXTPED" & Whc_Ref_Cli_Pro), "", 10)
                                            Case "ALB"
                                                Ws1 = Ws1 & formato(Par("TXTALB" & Whc_Ref_Cli_Pro), "", 10)
                                            Case "FAC"
                                                Ws1 = Ws1 & formato(Par("TXTFAC" & Whc_Ref_Cli_Pro), "", 10)
                                            Case Else
                                                Select Case Mid(Doc_ini, 1, 2)
                                                    Case "PR"
                                                        Ws1 = Ws1 & formato(Par("TXTPRE" & Whc_Ref_Cli_Pro), "", 10)
                                                    Case "PE"
                                                        Ws1 = Ws1 & formato(Par("TXTPED" & Whc_Ref_Cli_Pro), "", 10)
                                                    Case "AL"
                                                        Ws1 = Ws1 & formato(Par("TXTALB" & Whc_Ref_Cli_Pro), "", 10)
                                                    Case "FA"
                                                        Ws1 = Ws1 & formato(Par("TXTFAC" & Whc_Ref_Cli_Pro), "", 10)
                                                End Select
                                        End Select
                                        Ws1 = Ws1 & formato(Str(DrCI("NUM" & Cdc_ini)), "0000000", 0)
                                        Ws1 = Ws1 & "  "
                                        Ws1 = Ws1 & mk_fec(DrCI("FEC" & Cdc_ini))
                                    End If
                                    ' NR and SR references are added unless their parameter is
                                    ' "N". The whole text is cut to 65 characters after the
                                    ' closing asterisks, so long references can lose the end mark.
                                    If Par("ENL-NRETXT") <> "N" And Not Nada(DrCI("NRE" & Cdc_ini), False) Then
                                        Ws1 = Ws1 & " " & "NR:" & Trim(DrCI("NRE" & Cdc_ini))
                                    End If
                                    If Par("ENL-SRETXT") <> "N" And Not Nada(DrCI("SRE" & Cdc_ini), False) Then
                                        Ws1 = Ws1 & " " & "SR:" & Trim(DrCI("SRE" & Cdc_ini))
                                    End If
                                    Ws1 = Ws1 & " ******"
                                    Ws1 = Mid(Ws1, 1, 65)

                                    Dim Graba_Linea_Texto As Boolean = True

                                    ' No text line is written for an invoice with PAB 100, since
                                    ' its main header was never inserted.
                                    If Doc_fin = "FAC" And Valor(Dsd("PAB" & Cdc_fin)) = 100 Then
                                        Graba_Linea_Texto = False
                                    End If

                                    If Graba_Linea_Texto Then
                                        ' The text line is a detail row with MOD "-", the default
                                        ' warehouse and, when ENL-TOTANT is "S", the source's BRU
                                        ' value as price. VDL records which source document it
                                        ' came from.
                                        DrP = New_row(WDDPTC)
                                        DrP("DOC" & WDDPTC) = Dsd("DOC" & Cdc_fin)
                                        DrP("TIP" & WDDPTC) = Dsd("TIP" & Cdc_fin)
                                        DrP("SER" & WDDPTC) = Dsd("SER" & Cdc_fin)
                                        DrP("NUM" & WDDPTC) = Dsd("NUM" & Cdc_fin)
                                        Num_Lin_Ultimo_Des += 10
                                        DrP("LIN" & WDDPTC) = Num_Lin_Ultimo_Des
                                        DrP("MOD" & WDDPTC) = "-"
                                        DrP("DES" & WDDPTC) = Mid(Ws1, 1, 65)
                                        DrP("ALM" & WDDPTC) = Par("WAL")
                                        If Par("ENL-TOTANT") = "S" Then
                                            DrP("PRE" & WDDPTC) = DrCI("BRU" & Cdc_ini)
                                        End If
                                        DrP("VDL" & WDDPTC) = Viene_De_Documento_Tyc(DrCI("DOC" & Cdc_ini), DrCI("TIP" & Cdc_ini), DrCI("SER" & Cdc_ini), DrCI("NUM" & Cdc_ini), Whc_Ref_Cli_Pro)
                                        QuitarNulos(DrP, True, False, "")
                                        Graba(WDDPTC, DrP, "A", "", False, "", "", "", "", "")
                                    End If
                                    ' Ws3 keeps the source number for the UPDATE below and for
                                    ' Contador_Fac when the destination holds this one source.
                                    Ws3 = DrCI("NUM" & Cdc_ini)

                                    ' Source lines are copied unless MOD is empty, BLQ is "S", or
                                    ' ENL-LIN0 is "N" and TOT is empty.
                                    Dsi = Get_Det_Mod_All_Tyc(CliNOex, DrCI("DOC" & Cdc_ini), DrCI("TIP" & Cdc_ini), DrCI("SER" & Cdc_ini), DrCI("NUM" & Cdc_ini), Eor_Fac, "*", False)
                                    For Each Dr In Dsi.Tables(0).Rows
                                        Wplinea = True
                                        If Nada(Dr("MOD" & WDDCTC), False) Then
                                            Wplinea = False
                                        End If
                                        If Cadena(Dr("BLQ" & WDDCTC)) = "S" Then
                                            Wplinea = False
                                        End If
                                        If Par("ENL-LIN0") = "N" Then
                                            If Nada(Dr("TOT" & WDDCTC), True) Then
                                                Wplinea = False
                                            End If
                                        End If
                                        If Wplinea Then
                                            ' Each copied line is renumbered into the destination
                                            ' with its S columns cleared. For a PED source, each C
                                            ' quantity carried is C less S. Example: C03 of 10
                                            ' with S03 of 4 gives 6. TOT and CAN are then
                                            ' recomputed from the new quantities.
                                            DrI = Copy_Row(Dr, WDDCTC, WDDPTC)
                                            DrI("VDL" & WDDPTC) = Viene_De_Linea_TyC(Dr, Whc_Ref_Cli_Pro)
                                            Num_Lin_Ultimo_Des += 10
                                            DrI("LIN" & WDDPTC) = Num_Lin_Ultimo_Des
                                            DrI("DOC" & WDDPTC) = Dsd("DOC" & Cdc_fin)
                                            DrI("TIP" & WDDPTC) = Dsd("TIP" & Cdc_fin)
                                            DrI("SER" & WDDPTC) = Dsd("SER" & Cdc_fin)
                                            DrI("NUM" & WDDPTC) = Dsd("NUM" & Cdc_fin)
                                            For Num_Talla = 1 To Max_Tallas
                                                DrI("S" & Format(Num_Talla, "00") & WDDPTC) = 0
                                            Next Num_Talla

                                            For Num_Talla = 1 To Max_Tallas
                                                If Dr("DOC" & WDDCTC) = "PED" Then
                                                    DrI("C" & Format(Num_Talla, "00") & WDDPTC) = Dr("C" & Format(Num_Talla, "00") & WDDCTC) - Valor_00(Dr("S" & Format(Num_Talla, "00") & WDDCTC))
                                                Else
                                                    DrI("C" & Format(Num_Talla, "00") & WDDPTC) = Dr("C" & Format(Num_Talla, "00") & WDDCTC)
                                                End If
                                            Next Num_Talla
                                            DrI("TOT" & WDDPTC) = Total_Linea_Tyc(DrI, WDDPTC)
                                            DrI("CAN" & WDDPTC) = Cantidad_Linea_Tyc(DrI, WDDPTC)

                                            ' Dt starts as an empty clone of the destination line
                                            ' table. DrC and Dtd wrap the source line and the new
                                            ' line as one-row tables for ActLin_Ddctc_Ddptc.
                                            Dt = DrI.Table.Clone()
                                            DrC = Convierte_Row_Table(Dr)
                                            Dtd = Convierte_Row_Table(DrI)

                                            If Not (Dr("DOC" & WDDCTC) = "ALB" And DrI("DOC" & WDDPTC) = "FAC") Then
                                                ' Outside partial mode, the table passed for a PED
                                                ' source line carries quantities of C less S,
                                                ' matching what the new line received.
                                                If Not Wparcial_Linea_Unidad And Doc_ini = "PED" Then
                                                    For Num_Talla = 1 To Max_Tallas
                                                        DrC.Rows(0)("C" & Format(Num_Talla, "00") & WDDCTC) = DrC.Rows(0)("C" & Format(Num_Talla, "00") & WDDCTC) - Valor_00(DrC.Rows(0)("S" & Format(Num_Talla, "00") & WDDCTC))
                                                    Next Num_Talla
                                                End If

                                                'Si enlazo un presupuesto con otro ya no me desglosa el descuento, lo hago con update para que no de error
                                                If Eor_Fac = "E" Then
                                                    If Not (Cadena(DrCI("VD0" & Cdc_ini)) = "PRE" And InStr(Cadena(Dr("DES" & WDDCTC)), "PRESUP") > 0) Then
                                                        ActLin_Ddctc_Ddptc(DrC, Dt, Eor_Fac, "NO-TOCAR-DORTC")
                                                    End If
                                                    ActLin_Ddctc_Ddptc(Dt, Dtd, Eor_Fac, "")
                                                End If

                                            End If

                                            ' For an invoice with a PAB value, each line is split
                                            ' between the main invoice (DrI) and a type "1" line
                                            ' (DrL) of the second document. DrP keeps the line's
                                            ' values from before the split, so both shares are
                                            ' computed from the original figures.
                                            If Doc_fin = "FAC" And Not Nada(Dsd("PAB" & Cdc_fin), True) Then

                                                'Antes de cambiar el pvp
                                                DrP = New_row(WDDPTC)
                                                For Fila = 0 To DrI.Table.Columns.Count - 1
                                                    DrP.Item(Fila) = DrI.Item(Fila)
                                                Next Fila

                                                DrL = Copy_Row(DrI, WDDPTC, WDDPTC)
                                                DrL("TIP" & WDDPTC) = "1"
                                                DrL("NUM" & WDDPTC) = DsF("NUM" & Cdc_fin)

                                                ' With PABTIPO "03", units are dealt one by one. A
                                                ' unit goes to the main line while the second
                                                ' document's share of units exceeds PAB, otherwise
                                                ' to the second line. Example with PAB 30 and 10
                                                ' units: the units go second, main, main, main,
                                                ' second, main, main, second, main, main, so 3 go to
                                                ' the second line and 7 stay on the main line.
                                                If Par("PABTIPO") = "03" Then
                                                    'Nuevo tipo de abono parcial, sobre las cantidades del propio documento
                                                    'Inicializar las cantidades
                                                    For Num_Talla = 1 To Max_Tallas
                                                        DrI("C" & Format(Num_Talla, "00") & WDDPTC) = 0
                                                        DrL("C" & Format(Num_Talla, "00") & WDDPTC) = 0
                                                    Next Num_Talla

                                                    For Num_Talla = 1 To Max_Tallas
                                                        For Hor = 1 To CType(DrP("C" & Format(Num_Talla, "00") & WDDPTC), Int16)
                                                            If (Num_Bul_cont_i + Num_Bul_fin_i) = 0 Then
                                                                Wporc = 0
                                                            Else
                                                                Wporc = 100 * (Num_Bul_fin_i / (Num_Bul_cont_i + Num_Bul_fin_i))
                                                            End If
                                                            If Wporc > Dsd("PAB" & Cdc_fin) Then
                                                                DrI("C" & Format(Num_Talla, "00") & WDDPTC) = DrI("C" & Format(Num_Talla, "00") & WDDPTC) + 1
                                                                Num_Bul_cont_i += 1
                                                            Else
                                                                DrL("C" & Format(Num_Talla, "00") & WDDPTC) = DrL("C" & Format(Num_Talla, "00") & WDDPTC) + 1
                                                                Num_Bul_fin_i += 1
                                                            End If
                                                        Next Hor
                                                    Next Num_Talla
                                                Else
                                                    'Antigua
                                                    DrI("PRE" & WDDPTC) = Valor_00(DrI("PRE" & WDDPTC) * (1 - (Dsd("PAB" & Cdc_fin) / 100)))
                                                    ' In the other mode quantities stay whole and prices
                                                    ' are split instead. Example with PAB 20 and price
                                                    ' 50: the main line keeps 40 and the second line
                                                    ' gets 10, the same for each size price P01 onwards.
                                                    For Num_Talla = 1 To Max_Tallas
                                                        DrI("P" & Format(Num_Talla, "00") & WDDPTC) = Valor_00(DrI("P" & Format(Num_Talla, "00") & WDDPTC) * (1 - (Dsd("PAB" & Cdc_fin) / 100)))
                                                    Next Num_Talla
                                                End If


                                                If Not Par("PABTIPO") = "03" Then
                                                    DrL("PRE" & WDDPTC) = Valor_00((DrP("PRE" & WDDPTC)) * (Dsd("PAB" & Cdc_fin) / 100))
                                                    For Num_Talla = 1 To Max_Tallas
                                                        DrL("P" & Format(Num_Talla, "00") & WDDPTC) = Valor_00((DrP("P" & Format(Num_Talla, "00") & WDDPTC)) * (Dsd("PAB" & Cdc_fin) / 100))
                                                    Next Num_Talla
                                                End If
                                                DrI("TOT" & WDDPTC) = Total_Linea_Tyc(DrI, WDDPTC)
                                                DrI("CAN" & WDDPTC) = Cantidad_Linea_Tyc(DrI, WDDPTC)

                                                DrL("TOT" & WDDPTC) = Total_Linea_Tyc(DrL, WDDPTC)

                                                DrL("CAN" & WDDPTC) = Cantidad_Linea_Tyc(DrL, WDDPTC)

                                                ' A second-document line whose total comes to zero
                                                ' is not stored.
                                                If DrL("TOT" & WDDPTC) <> 0 Then
                                                    Inserta(WDDPTC, DrL, Error_Inserta)
                                                End If

                                            End If
                                            ' The main line is stored unless the main invoice was
                                            ' not created (PAB 100).
                                            If Not (Doc_fin = "FAC" And Valor(Dsd("PAB" & Cdc_fin)) = 100) Then
                                                Inserta(WDDPTC, DrI, Error_Inserta)
                                            End If

                                        End If
                                    Next

                                    ' The source gets state "X" and VA0 to VA3 pointing at its
                                    ' destination. Its FEE takes the destination date when FEE is
                                    ' empty, except for PR types and when a customer link has
                                    ' ENLDOCFEE "N".
                                    Tipo_Grabacion = "X"
                                    Wmr = ""

                                    If Not (Mid(Doc_ini, 1, 2) = "PR") Then
                                        'Si en la empresa no se deja modificar la fecha no tengo porque informarla
                                        If Not (Eor_Fac = "E" And Par("ENLDOCFEE") = "N") Then
                                            If Nada(DrCI("FEE" & Cdc_ini), False) Then
                                                Wmr = Wmr & ", FEE" & Cdc_ini & " = '" & Replace(Dsd("FEC" & Cdc_fin), "'", "''") & "'"
                                            End If
                                        End If
                                    End If

                                    W1 = DrCI("DOC" & Cdc_ini)
                                    W3 = DrCI("SER" & Cdc_ini)
                                    ' Deleting the row in DsIni keeps it out of later passes and
                                    ' out of the final pending count. The database row is changed
                                    ' by the UPDATE below, not by this delete.
                                    DrCI.Delete()
                                    If Existe_Texto("EST" & Cdc_ini) Then
                                        Texto("EST" & Cdc_ini).Text = Tipo_Grabacion
                                        Texto("VA0" & Cdc_ini).Text = Wtd1
                                        Texto("VA1" & Cdc_ini).Text = Wtd2
                                        Texto("VA2" & Cdc_ini).Text = Wtd3
                                        Texto("VA3" & Cdc_ini).Text = WtP1
                                    End If
                                    Ws1 = "UPDATE " & Cdc_ini & " SET EST" & Cdc_ini & " = '" & Tipo_Grabacion & "' , VA0" & Cdc_ini & " = '" & Wtd1 & "' , VA1" & Cdc_ini & " = '" & Wtd2 & "' , VA2" & Cdc_ini & " = '" & Wtd3 & "' , VA3" & Cdc_ini & " = " & WtP1 & Wmr & " WHERE DOC" & Cdc_ini & " = '" & W1 & "' AND TIP" & Cdc_ini & " = '" & Tip_ini & "' AND SER" & Cdc_ini & " = '" & W3 & "' AND NUM" & Cdc_ini & " = " & Ws3
                                    Sql(Ws1, "", False, True)
                                End If

                                If WNoHacerlo = False Then
                                    If DsC.Tables(0).Rows(0)("BLQ" & Whc_Ref_Cli_Pro) = "S" Then
                                        DrCI.Delete()
                                    End If
                                End If
                            End With
                        End If
                    Next


' The row loop ends here normally or by the jump on a customer change. A destination still open is
' closed the same way as before a new one starts.
Siguiente:

                    If Creado_Fact_Enl = True Then
                        If Num_Lin_Fac_Enl > 1 Then
                            Contador_Fac = -1
                        Else
                            Contador_Fac = Ws3
                        End If
                        If Not (Doc_fin = "FAC" And Valor(Dsd("PAB" & Cdc_fin)) = 100) Then
                            Dsd = Fin_creacion_doc_Tyc(Eor_Fac, WCTT_fin, Dsd.Table.Rows(0)("DOC" & Cdc_fin), Dsd.Table.Rows(0)("TIP" & Cdc_fin), Dsd.Table.Rows(0)("SER" & Cdc_fin), Dsd.Table.Rows(0)("NUM" & Cdc_fin), Contador_Fac, Wsuma_imp_prev)
                        End If
                        If Doc_fin = "FAC" And Not Nada(Dsd("PAB" & Cdc_fin), True) Then
                            DsF = Fin_creacion_doc_Tyc(Eor_Fac, WCTT_fin, DsF.Table.Rows(0)("DOC" & Cdc_fin), DsF.Table.Rows(0)("TIP" & Cdc_fin), DsF.Table.Rows(0)("SER" & Cdc_fin), DsF.Table.Rows(0)("NUM" & Cdc_fin), Contador_Fac, 0)
                        End If
                        Creado_Fact_Enl = False
                        If Pregunta_Si Then
                            GoTo Accept
                        End If
                    End If
                    ' Another pass runs only when a row was deferred in this one. The flag is
                    ' cleared first so the next pass decides again.
                    If Otra_Pasada = True Then
                        Otra_Pasada = False
                    Else
                        Exit Do
                    End If
                Loop

                ' The closing message is shown only outside question mode, partial mode and
                ' printing, and only when the form has no OKENL box. It depends on whether any
                ' destination number was recorded.
                If Not Pregunta_Si And Not Existe_Texto("OKENL") And Not Wparcial_Albaran And Not Wpregunta_Imprimir Then
                    If Wimpp_fin_f <> 0 Then
                        MsgBox("Proceso finalizado", MsgBoxStyle.Information)
                    Else
                        MsgBox("No ha generado ningún documento", MsgBoxStyle.Information)
                    End If
                End If
Accept:

                ' Question mode moves to the third tab and fills it with the customer or supplier
                ' name and the header of the last destination in Dsd. FEV is brought up to FEC
                ' again before it is shown.
                If Pregunta_Si And Not Wimpp_fin_f = 0 Then
                    Tab.SelectedIndex = 2
                    If Eor_Fac = "E" Then
                        DsC = Get_Cli(CliNOex, Dsd(Whc_Ref_Cli_Pro & Cdc_fin), "*", False)
                    Else
                        DsC = Get_Pro(CliNOex, Dsd(Whc_Ref_Cli_Pro & Cdc_fin), "*", False)
                    End If
                    Texto("DATOS").Text = DsC.Tables(0).Rows(0)("NOM" & Whc_Ref_Cli_Pro)
                    Texto("DOCDAT").Text = Dsd("DOC" & Cdc_fin)
                    Texto("TIPDAT").Text = Dsd("TIP" & Cdc_fin)
                    Texto("NUMDAT").Text = Dsd("NUM" & Cdc_fin)
                    Texto("TOTDOC").Text = mk_edit("1", Dsd("TOT" & Cdc_fin), True)
                    Texto("SRE").Text = ""
                    Texto("BULTOS").Text = "0"
                    Texto("ARTICULO").Text = ""
                    Texto("DESCRIP").Text = ""
                    Texto("FECHADOC").Text = Texto("FECHA").Text
                    If DateDiff(DateInterval.Day, CType(Dsd("FEV" & Cdc_fin), Date), CType(Dsd("FEC" & Cdc_fin), Date)) > 0 Then
                        Dsd("FEV" & Cdc_fin) = Dsd("FEC" & Cdc_fin)
                    End If
                    Texto("FECVALOR").Text = Dsd("FEV" & Cdc_fin)
                    Texto("SRE").Focus()
                Else

                    ' Printing covers the range of main destinations and then the range of second
                    ' documents of type "1". In partial mode it runs even when no new number was
                    ' recorded.
                    If Wpregunta_Imprimir = True And (Not Wimpp_fin_f = 0 Or Wparcial_Albaran) Then
                        Imprime_doc_Tyc(Cdc_fin, WTnum_enlace_ini, Doc_fin, Wimpp_fin_f, Wimpp_fin_c, Tip_fin, Eor_Fac)
                    End If

                    If Wpregunta_Imprimir = True And (Not WimppD_fin_f = 0 Or Wparcial_Albaran) Then
                        Imprime_doc_Tyc(Cdc_fin, WTnum_enlace_ini, Doc_fin, WimppD_fin_f, WimppD_fin_c, "1", Eor_Fac)
                    End If

                End If

                ' The controls go back to the state saved at the start.
                If Wbtn_Aceptar Then
                    Rnormal()
                    For I_Boto = 1 To UBound(MBot) - 1
                        MBot(I_Boto).Enabled = Boton1_Estado(I_Boto)
                    Next I_Boto
                    For I_Texto = 1 To UBound(MTxt) - 1
                        MTxt(I_Texto).Enabled = Texto1_Estado(I_Texto)
                    Next I_Texto
                End If
                ' Any row not deleted means some source was not linked. The form returns to the
                ' first tab only when all sources were linked outside partial and question modes.
                Algun_no_enlazado = False
                For Each DrCI In DsIni.Tables(0).Rows
                    If Not DrCI.RowState = DataRowState.Deleted Then
                        Algun_no_enlazado = True
                    End If
                Next
                If Not Wparcial_Albaran And Not Algun_no_enlazado And Not Pregunta_Si Then
                    Tab.SelectedIndex = 0
                End If
            End If
        End If
    End Sub

End Class
