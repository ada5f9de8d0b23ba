' Builds a per-client price list in an in-memory table named L06 and returns it in a DataSet,
' optionally exporting it to PDF and to a tab-separated file. For each client in the requested
' range it adds rows from a fixed sequence of sources: first the client's CLA agreements, then,
' depending on Datos, either the articles covered by open CLA ranges or an article list priced
' through Precios, and last the client's CLF classification discounts. Before most rows are added,
' a Select on client code and article code skips an article already listed for that client, so the
' earlier source keeps the row. Family names come from one FAM query loaded at the start and are
' looked up in memory. Rarena and Rnormal are called around the whole run.
Option Strict Off
Option Explicit On

Partial Public Class FR_MANT
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Datos chooses the extra sources ("04" expands CLA ranges; "01" prices the articles in the
    ''' given ranges; "03" prices the client's own CLN articles), while Vigencia and FamIni/FamFin
    ''' only matter in the "01"/"03" paths. Fecha is embedded as a quoted literal in every date
    ''' comparison. Fichero_Excel is ByRef: when it is empty and Exporta_Excel is "S", it returns
    ''' the path that was actually used.
    ''' </summary>
    Private Function Listado_Tarifa_Clientes(ByVal CliIni As String,
                                      ByVal CliFin As String,
                                      ByVal ArtIni As String,
                                      ByVal ArtFin As String,
                                      ByVal Datos As String,
                                      ByVal Fecha As String,
                                      ByVal Vigencia As String,
                                      ByVal Exporta_Excel As String,
                                      ByVal FamIni As String,
                                      ByVal FamFin As String,
                                      ByVal TarArt As String,
                                      ByVal SubIni As String,
                                      ByVal SubFin As String,
                                      ByVal Abre_Excel As String,
                                      ByRef Fichero_Excel As String,
                                      ByVal Formato_rpt As String, ByVal Fichero_Pdf As String) As DataSet

        ' Qy_Ds is the result and holds only the L06 table, so Tables(0) always refers to L06
        ' after it is added.
        Dim Qy_Ds As DataSet = New DataSet, Qy_Art As DataSet, Qy_Fam As DataSet
        Dim Qy_F As DataSet
        Dim Dr As DataRow, Dr_Ds As DataRow, Dr_Et As DataRow, drw() As DataRow
        Dim Dr_Art As DataRow
        Dim dt_L06 As DataTable
        Dim C As DataColumn
        Dim dr_F As DataRow
        Dim Qy_cli As DataSet
        Dim dr_cli As DataRow
        ' Neto, T1, T2 and T3 are read right after each Precios call or are copied from a CLA row,
        ' and are then stored in PREL06 and DT1L06 to DT3L06.
        Dim Neto As Double, T1 As Double, T2 As Double, T3 As Double, F_Vigencia As Double, Of3 As Double
        Dim Iva As Boolean, TarifaPlana As Boolean
        Dim Tipo As String
        Dim Tabla As String
        Dim Pila As String
        Dim Fich_Art As String, Sql As String, Tarifa As String
        ' Condi is set at most once and is never cleared, so the same subfamily filter applies to
        ' every client in the loop.
        Dim Condi As String = ""
        Dim Cond_Cli As String
        Dim Cni As Short

        ' sBid is passed to Precios only in the "01"/"03" pricing call, and its value afterwards
        ' decides whether one installation keeps the row.
        Dim sBid As String = ""
        Dim hayNealiva As Boolean
        Dim cFicheroSalida As String
        Dim Cond3 As String
        Dim Pasar_VARIACIONTARIFA As String

        Cond3 = ""

        ' Rarena here and Rnormal just before the return frame the whole listing, including the
        ' exports.
        Rarena()
        ' The L06 columns are defined by hand, and the report and export rely on these exact
        ' names. The string lengths are fixed, except for EANL06 and NOMFAML06, which get their
        ' lengths from Lon_Campo.
        dt_L06 = New DataTable()
        dt_L06.TableName = "L06"

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "CLIL06"
        dt_L06.Columns.Add(C)

        ' TIPL06 records which source produced the row: "CLA", "ART" or "CLF".
        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "TIPL06"
        C.MaxLength = 3
        dt_L06.Columns.Add(C)

        ' TIPSUBL06 holds a finer tag: "CLA", "ART", "OFE", "VOL" or "CLF".
        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "TIPSUBL06"
        C.MaxLength = 3
        dt_L06.Columns.Add(C)

        ' ARTL06 is "-" for rows that stand for an article range or a classification rather than a
        ' single article.
        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "ARTL06"
        C.MaxLength = 15
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "EANL06"
        C.MaxLength = Lon_Campo("EANART")
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "DESL06"
        C.MaxLength = 65
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "ENVL06"
        C.MaxLength = 10
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "FAML06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "NOMFAML06"
        C.MaxLength = Lon_Campo("NOMFAM")
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "PREL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "DT1L06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "DT2L06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "DT3L06"
        dt_L06.Columns.Add(C)

        ' PRIL06 through FEFL06 copy the bounds of the CLA agreement, so the report can show which
        ' range or period the price came from.
        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "PRIL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "PRFL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "ARIL06"
        C.MaxLength = 15
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "ARFL06"
        C.MaxLength = 15
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "FAIL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "FAFL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "SUIL06"
        dt_L06.Columns.Add(C)


        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "SUFL06"
        dt_L06.Columns.Add(C)

        ' CAIL06 and CAFL06 use -99999999 and 99999999 to mean that the agreement has no quantity
        ' limits. The tests further down compare against exactly these values.
        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "CAIL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "CAFL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.DateTime")
        C.ColumnName = "FEIL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.DateTime")
        C.ColumnName = "FEFL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.String")
        C.ColumnName = "OF3L06"
        C.MaxLength = 15
        dt_L06.Columns.Add(C)

        ' OF3L06 and OF4L06 are filled only from CLA rows, and a non-empty OF4L06 makes the row an
        ' "OFE" subtype.
        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "OF4L06"
        dt_L06.Columns.Add(C)

        ' FMODCLNL06 is filled only in the "01"/"03" path for one Empresa setting. Otherwise it
        ' stays empty.
        C = New DataColumn()
        C.DataType = System.Type.GetType("System.DateTime")
        C.ColumnName = "FMODCLNL06"
        dt_L06.Columns.Add(C)

        C = New DataColumn()
        C.DataType = System.Type.GetType("System.Double")
        C.ColumnName = "PIVAL06"
        dt_L06.Columns.Add(C)

        ' The same cFicheroSalida value is passed to every Precios call in this run.
        cFicheroSalida = TextoText("DIE" & Fic)


        ' With TarArt "S", the article queries in the "01"/"03" paths also require TARART = 'S'.
        If TarArt = "S" Then
            Pasar_VARIACIONTARIFA = " AND TARART = 'S' " '--uso tarifa artículo
        Else
            Pasar_VARIACIONTARIFA = ""
        End If


        ' Families are read once, and each row looks up its family with an in-memory Select. An
        ' unknown family code is shown as "*** NO EXISTE ***" instead of failing.
        Sql = "SELECT CODFAM, NOMFAM FROM FAM"

        Qy_Fam = Sel(Sql)

        Qy_Ds.Tables.Add(dt_L06)


        ' The client range is given to Construct as "ini:fin". Quita_and wraps it because it is
        ' the first condition after WHERE.
        Sql = "SELECT CODCLI, TARCLI, TTACLI FROM CLI WHERE " & Quita_and(Construct(CliIni & ":" & CliFin, "CODCLI", "N"))

        Qy_cli = Sel(Sql)

        For Each dr_cli In Qy_cli.Tables(0).Rows

            ' Tabla is reset for each client because the "01"/"03" path sets it to "ART" and the
            ' classification block sets it to "CLF".
            Tabla = "CLA"

            '--- cliente & T.A
            If Nada(dr_cli("TTACLI"), True) Then
                ' A CLA row applies when its client range CLICLA..CLFCLA contains the client code.
                ' For example, client 150 matches a row with 100..200.
                Cond_Cli = Construct(">=" & dr_cli("CODCLI"), "CLICLA", "N") & Construct("<=" & dr_cli("CODCLI"), "CLFCLA", "N")
            Else
                ' When the client has a TTACLI code, a CLA row also applies if its range contains
                ' that code. The two range tests are combined with OR inside one parenthesised AND
                ' term.
                Cond_Cli = " and ((" & Quita_and(Construct(">=" & dr_cli("CODCLI"), "CLICLA", "N") &
                        Construct("<=" & dr_cli("CODCLI"), "CLFCLA", "N")) &
                        ") OR (" & Quita_and(Construct(">=" & dr_cli("TTACLI"), "CLICLA", "N") &
                        Construct("<=" & dr_cli("TTACLI"), "CLFCLA", "N")) &
                        "))"
            End If


            ' Cond3 is reset for each client because the "03" branch reuses it for its validity
            ' filter.
            Cond3 = ""
            ' For one Empresa setting, CLA rows marked with that OBSCLA text are left out of this
            ' query.
            If Empresa("BELROTIX") Then
                Cond3 = " AND OBSCLA NOT LIKE 'VARIACION TARIFA' "
            End If

            ' The inner join expands each CLA article range into every article inside it, except
            ' the catch-all range from "-" to "ZZZZ...", which joins only its start, so it gives one
            ' row. The other branch's left join only matches when the range start is itself an
            ' article code, so range rows come back without an article.
            If Datos = "04" Then
                ' The article filter requires ARICLA >= ArtIni and ARFCLA <= ArtFin, so only
                ' agreements whose whole range lies inside the selection are read. The date filter
                ' keeps rows with FEICLA <= Fecha <= FEFCLA.
                Sql = "SELECT CLA.*, " &
                       "CODART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART," &
                       "ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART,SUBART " &
                       "FROM CLA " &
                       "INNER JOIN ART ON ARICLA <= CODART AND ARFCLA >= CODART AND (ARICLA <> '-' OR ARFCLA NOT LIKE 'ZZZZ%' OR ARICLA = CODART) " &
                       "WHERE " & Quita_and(Construct(">=" & ArtIni, "ARICLA", "A") &
                       Construct("<=" & ArtFin, "ARFCLA", "A")) & Cond_Cli &
                       " AND FEICLA <= '" & Replace(Fecha, "'", "''") & "' AND FEFCLA >= '" & Replace(Fecha, "'", "''") & "'" & Cond3
            Else '--- Todos los NETCLAs del cliente de tarifa 

                Sql = "SELECT CLA.*, " &
                            "CODART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART," &
                            "ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART,SUBART " &
                            "FROM CLA " &
                            "LEFT OUTER JOIN ART ON ARICLA = CODART " &
                            "WHERE " & Quita_and(Construct(">=" & ArtIni, "ARICLA", "A") &
                             Construct("<=" & ArtFin, "ARFCLA", "A")) & Cond_Cli &
                             " AND FEICLA <= '" & Replace(Fecha, "'", "''") & "' AND FEFCLA >= '" & Replace(Fecha, "'", "''") & "'" & Cond3

            End If

            Qy_F = Sel(Sql)

            For Each dr_F In Qy_F.Tables(0).Rows
                ' QuitarNulos is applied to each row before any of its fields are compared or
                ' copied.
                QuitarNulos(dr_F)

                Dr = dr_F

                '--- Revisa duplicados
                If UBound(Qy_Ds.Tables(0).Select(
                       "CLIL06 = " & dr_cli("CODCLI") & " AND ART" & "L06" & "='" & Dr("CODART") & "'")) = -1 Then
                    Dr_Ds = Qy_Ds.Tables(0).NewRow

                    Dr_Ds("CLIL06") = dr_cli("CODCLI")
                    Dr_Ds("PRIL06") = Dr("PRICLA")
                    Dr_Ds("PRFL06") = Dr("PRFCLA")
                    Dr_Ds("FAIL06") = Dr("FAICLA")
                    Dr_Ds("FAFL06") = Dr("FAFCLA")
                    Dr_Ds("SUIL06") = Dr("SUICLA")
                    Dr_Ds("SUFL06") = Dr("SUFCLA")
                    Dr_Ds("CAIL06") = Dr("CAICLA")
                    Dr_Ds("CAFL06") = Dr("CAFCLA")
                    Dr_Ds("FEIL06") = Dr("FEICLA")
                    Dr_Ds("FEFL06") = Dr("FEFCLA")
                    Dr_Ds("TIPL06") = Tabla


                    ' When either quantity bound differs from its no-limit value, the starting
                    ' quantity is passed to Precios. For example, CAICLA 10 and CAFCLA 99999999
                    ' give 10, while both no-limit values give 0.
                    F_Vigencia = 0
                    If Dr_Ds("CAIL06") <> -99999999.0 Or Dr_Ds("CAFL06") <> 99999999.0 Then
                        F_Vigencia = Dr_Ds("CAIL06")
                    End If


                    ' Single-article rows and narrower ranges are priced by Precios with Tarifa
                    ' "E" and the article code. The catch-all "-" to "ZZZZ..." range takes NETCLA
                    ' and DT1CLA to DT3CLA directly from the agreement.
                    If (Dr("ARICLA") <> "-") Or (Not Mid(Dr("ARFCLA"), 1, 4) = "ZZZZ") Then
                        Tarifa = "E" : Tipo = Dr("CODART")
                        Call Precios(Tarifa _
                             , Tipo, F_Vigencia _
                             , dr_cli("CODCLI"), Fecha, "", "CFC", 0, Dr("PROART") _
                             , Dr("FAMART"), Dr("PV1ART"), Dr("PV2ART") _
                             , Dr("PV3ART"), Dr("PV4ART"), Dr("PV5ART") _
                             , Dr("PV6ART"), Dr("IVAART"), Dr("UNCART"), Dr("DT1ART") _
                             , dr_cli("TARCLI"), dr_cli("TTACLI") _
                             , Neto, T1, T2, T3, Of3, Iva _
                             , "", Cadena(Dr("IOFART")), Cadena(Dr("FOFART")) _
                             , cFicheroSalida, IdPantalla, False _
                             , 0, "", Par("WAL"))
                    Else
                        Neto = Dr("NETCLA")
                        T1 = Dr("DT1CLA")
                        T2 = Dr("DT2CLA")
                        T3 = Dr("DT3CLA")
                    End If

                    ' The family comes from the joined article. Range rows without an article
                    ' therefore take whatever value the row holds after QuitarNulos.
                    Dr_Ds("FAML06") = Dr("FAMART")

                    drw = Qy_Fam.Tables(0).Select("CODFAM = " & Dr_Ds("FAML06"))

                    If UBound(drw) = -1 Then
                        Dr_Ds("NOMFAML06") = "*** NO EXISTE ***"
                    Else
                        Dr_Ds("NOMFAML06") = drw(0)("NOMFAM")
                    End If

                    ' A row is stored as a range when no article was joined or when it is the
                    ' catch-all range. It keeps the CLA bounds and has no EAN, description or VAT.
                    ' A concrete article sets both bounds to its own code.
                    If Nada(Dr("CODART")) Or
                           (Dr("ARICLA") = "-" And Mid(Dr("ARFCLA"), 1, 4) = "ZZZZ") Then
                        Dr_Ds("ARIL06") = Dr("ARICLA")
                        Dr_Ds("ARFL06") = Dr("ARFCLA")
                        Dr_Ds("ARTL06") = "-"   '--- Rango
                    Else
                        Dr_Ds("ARIL06") = Dr("CODART")
                        Dr_Ds("ARFL06") = Dr("CODART")
                        Dr_Ds("ARTL06") = Dr("CODART")
                        Dr_Ds("EANL06") = Dr("EANART")

                        ' PIVAL06 is the value Par returns for "IV" followed by the article's
                        ' IVAART code.
                        Dr_Ds("PIVAL06") = Par("IV" & Dr("IVAART"))
                        Dr_Ds("DESL06") = Dr("DESART")
                        Dr_Ds("ENVL06") = Dr("ENVART")
                    End If

                    Dr_Ds("PREL06") = Neto
                    Dr_Ds("DT1L06") = T1
                    Dr_Ds("DT2L06") = T2
                    Dr_Ds("DT3L06") = T3

                    Dr_Ds("OF3L06") = Dr("OF3CLA")
                    Dr_Ds("OF4L06") = Dr("OF4CLA")

                    ' Pila is overwritten in order, so the last test that matches decides the
                    ' subtype. For example, an article row with OF4CLA 5 and CAICLA 10 ends up as
                    ' "VOL", not "OFE".
                    Pila = "CLA"

                    If Not Nada(Dr("CODART")) Then
                        Pila = "ART"
                    End If

                    If Not Nada(Dr_Ds("OF4L06"), True) Then
                        Pila = "OFE"
                    End If

                    ' This is the same no-limit test used to choose F_Vigencia above, so a "VOL"
                    ' row is always one that was priced with a quantity.
                    If Dr_Ds("CAIL06") <> -99999999 Or Dr_Ds("CAFL06") <> 99999999 Then
                        Pila = "VOL"
                    End If

                    Dr_Ds("TIPSUBL06") = Pila

                    QuitarNulos(Dr_Ds)

                    Qy_Ds.Tables(0).Rows.Add(Dr_Ds)
                End If

                Dr = Nothing
            Next

            ' Second "04" pass: the join requires both ends to equal one article code, so CODART
            ' IS NULL keeps only true ranges. Each of these ranges is then expanded into its
            ' articles. This query matches only the client's own code, not TTACLI, and does not
            ' apply the Cond3 exclusion.
            If Datos = "04" Then
                '--- SOLO PRODUCTOS LIBRES
                Sql = "SELECT CLA.*, CODART, EANART, DESART, ENVART " &
                            "FROM CLA LEFT OUTER JOIN ART ON ARICLA = CODART AND ARFCLA = CODART " &
                            "WHERE " & Quita_and(Construct(">=" & ArtIni, "ARICLA", "A") _
                            & Construct("<=" & ArtFin, "ARFCLA", "A")) _
                            & Construct(">=" & dr_cli("CODCLI"), "CLICLA", "N") _
                            & Construct("<=" & dr_cli("CODCLI"), "CLFCLA", "N") _
                            & " AND FEICLA <= '" & Replace(Fecha, "'", "''") & "' AND FEFCLA >= '" & Replace(Fecha, "'", "''") & "'" _
                            & " AND CODART IS NULL"

                Qy_F = Sel(Sql)

                For Each Dr In Qy_F.Tables(0).Rows
                    ' The articles inside a range are selected by the CLA article, family and
                    ' subfamily ranges together.
                    Sql = "SELECT CODART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART,ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART,SUBART FROM ART WHERE " &
                           Quita_and(Construct(Dr("ARICLA") & ":" & Dr("ARFCLA"), "CODART", "A")) &
                           Construct(Dr("FAICLA") & ":" & Dr("FAFCLA"), "FAMART", "N") &
                           Construct(Dr("SUICLA") & ":" & Dr("SUFCLA"), "SUBART", "A")

                    Qy_Art = Sel(Sql)

                    For Each dr_F In Qy_Art.Tables(0).Rows
                        Dr_Art = dr_F

                        '--- Revisa duplicados
                        QuitarNulos(dr_F)

                        ' Articles already added by the first pass or by an earlier range are
                        ' skipped, so the more specific CLA row keeps its price.
                        If UBound(Qy_Ds.Tables(0).Select(
                               "CLIL06 = " & dr_cli("CODCLI") & " AND ART" & "L06" & "='" & Dr_Art("CODART") & "'")) = -1 Then
                            Dr_Ds = Qy_Ds.Tables(0).NewRow

                            Dr_Ds("CLIL06") = dr_cli("CODCLI")

                            Dr_Ds("ARIL06") = Dr_Art("CODART")
                            Dr_Ds("ARFL06") = Dr_Art("CODART")
                            Dr_Ds("PRIL06") = Dr("PRICLA")
                            Dr_Ds("PRFL06") = Dr("PRFCLA")
                            Dr_Ds("FAIL06") = Dr("FAICLA")
                            Dr_Ds("FAFL06") = Dr("FAFCLA")
                            Dr_Ds("SUIL06") = Dr("SUICLA")
                            Dr_Ds("SUFL06") = Dr("SUFCLA")
                            Dr_Ds("FEIL06") = Dr("FEICLA")
                            Dr_Ds("FEFL06") = Dr("FEFCLA")
                            Dr_Ds("ARTL06") = Dr_Art("CODART")
                            Dr_Ds("EANL06") = Dr_Art("EANART")
                            Dr_Ds("PIVAL06") = Par("IV" & Dr_Art("IVAART"))
                            Dr_Ds("DESL06") = Dr_Art("DESART")
                            Dr_Ds("ENVL06") = Dr_Art("ENVART")
                            Dr_Ds("FAML06") = Dr_Art("FAMART")

                            drw = Qy_Fam.Tables(0).Select("CODFAM = " & Dr_Ds("FAML06"))

                            If UBound(drw) = -1 Then
                                Dr_Ds("NOMFAML06") = "*** NO EXISTE ***"
                            Else
                                Dr_Ds("NOMFAML06") = drw(0)("NOMFAM")
                            End If


                            ' Expanded articles are always tagged CLA/ART and priced with quantity
                            ' 0. Their quantity bounds and OF3/OF4 values are not copied.
                            Dr_Ds("TIPL06") = "CLA"
                            Dr_Ds("TIPSUBL06") = "ART"
                            Tarifa = "E" : Tipo = Dr_Art("CODART")
                            Call Precios(Tarifa _
                                 , Tipo, 0 _
                                 , dr_cli("CODCLI"), Fecha, "", "CFC", 0, Dr_Art("PROART") _
                                 , Dr_Art("FAMART"), Dr_Art("PV1ART"), Dr_Art("PV2ART") _
                                 , Dr_Art("PV3ART"), Dr_Art("PV4ART"), Dr_Art("PV5ART") _
                                 , Dr_Art("PV6ART"), Dr_Art("IVAART"), Dr_Art("UNCART"), Dr_Art("DT1ART") _
                                 , dr_cli("TARCLI"), dr_cli("TTACLI") _
                                 , Neto, T1, T2, T3, Of3, Iva _
                                 , "", Cadena(Dr_Art("IOFART")), Cadena(Dr_Art("FOFART")) _
                                 , cFicheroSalida, IdPantalla, False _
                                 , 0, "", Par("WAL"))

                            Dr_Ds("PREL06") = Neto
                            Dr_Ds("DT1L06") = T1
                            Dr_Ds("DT2L06") = T2
                            Dr_Ds("DT3L06") = T3

                            QuitarNulos(Dr_Ds)

                            Qy_Ds.Tables(0).Rows.Add(Dr_Ds)
                        End If

                        Dr_Art = Nothing
                    Next
                Next
            End If


            ' Third source: articles priced by Precios, read from CLN ("03") or from the article
            ' catalogue ("01").
            If Datos = "01" Or Datos = "03" Then
                '--- con NETART

                Tabla = "ART"

                If Datos = "03" Then
                    Cond3 = ""
                    ' With Vigencia "2", CLN rows must be valid on Fecha. Missing dates count as
                    ' open bounds through the ISNULL defaults.
                    If Vigencia = "2" Then  '--- Sólo vigentes
                        Cond3 = " AND ISNULL(FEICLN,'01-01-1900') <= '" & Replace(Fecha, "'", "''") & "' AND ISNULL(FEFCLN,'31-12-2050') >= '" & Replace(Fecha, "'", "''") & "'"
                    End If

                    If Not Nada(SubIni) Or Not Nada(SubFin) Then
                        Condi = Construct(SubIni & ":" & SubFin, "SUBART", "A")
                    End If

                    ' For two Empresa settings, the client's articles come from VI_CLI_ART instead
                    ' of CLN, and the TTACLI merge below is not done.
                    If Empresa("NORBEFEN") Or Empresa("DALLETRO") Then  '--- Artículos del cliente de cualquier tarifa
                        Sql = "SELECT CODART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART," & _
                                            "ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART FROM ART WHERE CODART IN (SELECT CODART FROM VI_CLI_ART WHERE CODCLI = " & dr_cli("CODCLI") & ") AND " & _
                                            Quita_and(Construct(ArtIni & ":" & ArtFin, "CODART", "A")) & _
                                            Construct(FamIni & ":" & FamFin, "FAMART", "N") & Condi & Cond3 & Pasar_VARIACIONTARIFA
                        Qy_Art = Sel(Sql)
                    Else
                        ' The article range here comes after "CLICLN =" instead of WHERE, so it is
                        ' concatenated without Quita_and.
                        Sql = "SELECT CODART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART," & _
                                            "DT1ART,IOFART,FOFART FROM CLN INNER JOIN ART ON ARTCLN = CODART WHERE CLICLN = " & dr_cli("CODCLI") & Construct(ArtIni & ":" & ArtFin, "ARTCLN", "A") & _
                                            Construct(FamIni & ":" & FamFin, "FAMART", "N") & Condi & Cond3 & Pasar_VARIACIONTARIFA
                        Qy_Art = Sel(Sql)
                        ' Accesos_Varios keeps a "TTACLI=S" or "TTACLI=N" marker, so the check for
                        ' any client with a TTACLI runs only while the marker is missing. Each
                        ' path appends exactly one marker.
                        If InStr(Accesos_Varios, "TTACLI=") = 0 Then
                            Sql = "SELECT TOP 1 CODCLI FROM CLI WHERE ISNULL(TTACLI,0) <> 0"
                            Qy_F = Sel(Sql)
                            If Qy_F.Tables(0).Rows.Count > 0 Then
                                Accesos_Varios = Accesos_Varios & "|TTACLI=S"
                            End If
                            If InStr(Accesos_Varios, "TTACLI=") = 0 Then
                                Accesos_Varios = Accesos_Varios & "|TTACLI=N"
                            End If
                        End If
                        ' The articles in the TTACLI client's CLN list are merged into Qy_Art by
                        ' copying columns by position. This relies on both SELECTs listing the
                        ' same columns in the same order. Codes already present, compared after
                        ' Trim, are skipped.
                        If InStr(Accesos_Varios, "TTACLI=S") > 0 Then

                            Sql = "SELECT CODART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART," & "DT1ART,IOFART,FOFART FROM CLN INNER JOIN CLI ON TTACLI = CLICLN INNER JOIN ART ON ARTCLN = CODART WHERE " & Quita_and(Construct(ArtIni & ":" & ArtFin, "ARTCLN", "A")) & " AND CODCLI = " & dr_cli("CODCLI") & Construct(FamIni & ":" & FamFin, "FAMART", "N") & Condi & Cond3 & Pasar_VARIACIONTARIFA
                            Qy_F = Sel(Sql)
                            If Qy_F.Tables(0).Rows.Count > 0 Then
                                For Each Dr In Qy_F.Tables(0).Rows
                                    If UBound(Qy_Art.Tables(0).Select("CODART='" & Trim(Dr("CODART")) & "'")) = -1 Then
                                        Dr_Ds = Qy_Art.Tables(0).NewRow
                                        For Cni = 0 To Dr.Table.Columns.Count - 1
                                            Dr_Ds(Cni) = Dr(Cni)
                                        Next
                                        Qy_Art.Tables(0).Rows.Add(Dr_Ds)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Else
                    ' "01" reads every catalogue article within the article, family and subfamily
                    ' ranges, whether or not the client has a CLN row.
                    If Not Nada(SubIni) Or Not Nada(SubFin) Then
                        Condi = Construct(SubIni & ":" & SubFin, "SUBART", "A")
                    End If

                    Sql = "SELECT CODART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART,ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART FROM ART WHERE " &
                    Quita_and(Construct(ArtIni & ":" & ArtFin, "CODART", "A")) & Construct(FamIni & ":" & FamFin, "FAMART", "N") & Pasar_VARIACIONTARIFA & Condi
                    Qy_Art = Sel(Sql)

                End If

                For Each Dr In Qy_Art.Tables(0).Rows
                    Dr_Art = Dr

                    '--- Revisa duplicados
                    QuitarNulos(Dr)

                    ' Articles already listed from CLA are skipped here, so an agreement takes
                    ' precedence over the computed article price.
                    If UBound(Qy_Ds.Tables(0).Select(
                           "CLIL06 = " & dr_cli("CODCLI") & " AND ART" & "L06" & "='" & Dr_Art("CODART") & "'")) = -1 Then

                        Dr_Ds = Qy_Ds.Tables(0).NewRow

                        Dr_Ds("CLIL06") = dr_cli("CODCLI")
                        Dr_Ds("ARTL06") = Dr_Art("CODART")
                        Dr_Ds("EANL06") = Dr_Art("EANART")
                        Dr_Ds("PIVAL06") = Par("IV" & Dr_Art("IVAART"))
                        Dr_Ds("DESL06") = Dr_Art("DESART")
                        Dr_Ds("ENVL06") = Dr_Art("ENVART")
                        Dr_Ds("FAML06") = Dr_Art("FAMART")

                        drw = Qy_Fam.Tables(0).Select("CODFAM = " & Dr_Ds("FAML06"))

                        If UBound(drw) = -1 Then
                            Dr_Ds("NOMFAML06") = "*** NO EXISTE ***"
                        Else
                            Dr_Ds("NOMFAML06") = drw(0)("NOMFAM")
                        End If

                        Dr_Ds("TIPL06") = Tabla

                        Tarifa = "E" : Tipo = Dr_Art("CODART")
                        ' sBid is passed to Precios, and its value after the call is tested next.
                        ' For one Empresa setting, a value other than "NETCLA" drops the row
                        ' before it is filled.
                        Precios(Tarifa _
                              , Tipo, 0 _
                              , dr_cli("CODCLI"), Fecha, "", "CFC", 0, Dr_Art("PROART") _
                              , Dr_Art("FAMART"), Dr_Art("PV1ART"), Dr_Art("PV2ART") _
                              , Dr_Art("PV3ART"), Dr_Art("PV4ART"), Dr_Art("PV5ART") _
                              , Dr_Art("PV6ART"), Dr_Art("IVAART"), Dr_Art("UNCART"), Dr_Art("DT1ART") _
                              , dr_cli("TARCLI"), dr_cli("TTACLI") _
                              , Neto, T1, T2, T3, Of3, Iva _
                              , "", Cadena(Dr_Art("IOFART")), Cadena(Dr_Art("FOFART")) _
                              , cFicheroSalida, IdPantalla, False _
                              , 0, sBid, Par("WAL"))
                        If sBid <> "NETCLA" And Empresa("BELDERIX") Then
                            Continue For
                        End If
                        Dr_Ds("PREL06") = Neto
                        Dr_Ds("DT1L06") = T1
                        Dr_Ds("DT2L06") = T2
                        Dr_Ds("DT3L06") = T3
                        ' hayNealiva starts True for each article, and only the zero-price rule
                        ' below can clear it.
                        hayNealiva = True
                        ' For one Empresa setting, the newest FMODCLN is taken from CLN rows for
                        ' this article and for the client or its TTACLI code. These rows must have
                        ' NETCLN equal to the computed Neto, unless the client has a
                        ' variation-marked CLA row.
                        If Empresa("BELROTIX") Then
                            Sql = "SELECT FMODCLN FROM CLN WHERE ARTCLN = '" & Replace(Dr_Ds("ARTL06") & "", "'", "''") & "'" &
                                      " AND ( CLICLN = " & Dr_Ds("CLIL06") & " OR CLICLN IN (SELECT ISNULL(TTACLI,0) FROM CLI WHERE CODCLI = " & Dr_Ds("CLIL06") & ")) AND (NETCLN = " & Valor_Str(Neto) &
                                      "  OR (SELECT COUNT(*) FROM CLA WHERE CLICLA = " & Dr_Ds("CLIL06") & " AND OBSCLA LIKE 'VARIACION TARIFA') >0 ) ORDER BY FMODCLN DESC"
                            Qy_F = Sel(Sql)
                            If Qy_F.Tables(0).Rows.Count > 0 Then
                                If IsDate(Qy_F.Tables(0).Rows(0).Item("FMODCLN")) Then
                                    Dr_Ds("FMODCLNL06") = Qy_F.Tables(0).Rows(0).Item("FMODCLN")
                                End If
                            Else
                                ' When no CLN row matched, the highest NETCLN for the article and
                                ' client decides: if it is 0, the listed price is forced to 0.
                                Sql = "SELECT NETCLN FROM CLN WHERE ARTCLN = '" & Replace(Dr_Ds("ARTL06") & "", "'", "''") & "'" &
                                      " AND (CLICLN = " & Dr_Ds("CLIL06") & " OR CLICLN IN (SELECT TTACLI FROM CLI WHERE CODCLI = " & Dr_Ds("CLIL06") & ") ) ORDER BY NETCLN DESC"
                                Qy_F = Sel(Sql)
                                If Qy_F.Tables(0).Rows.Count > 0 Then
                                    If Valor(Qy_F.Tables(0).Rows(0).Item("NETCLN")) = 0 Then
                                        Neto = 0
                                        Dr_Ds("PREL06") = Neto
                                    End If
                                End If
                            End If
                        End If
                        ' Under the same setting, rows whose Neto is 0 are not added, except for
                        ' client code 2723.
                        If Empresa("BELROTIX") AndAlso (Dr_Ds("CLIL06") <> 2723 And Neto = 0) Then
                            hayNealiva = False
                        End If
                        If hayNealiva Then
                            QuitarNulos(Dr_Ds)
                            Qy_Ds.Tables(0).Rows.Add(Dr_Ds)
                        End If
                    End If

                    Dr_Art = Nothing
                Next
            End If

            '------------- circulos clasificaciones DE CLIENTES ----------------
            Tabla = "CLF"

            ' Classification discounts are read for the exact client code, with no article or date
            ' filters. Each one becomes a family-level row with ARTL06 "-".
            Sql = "SELECT * FROM CLF WHERE " & Quita_and(Construct(dr_cli("CODCLI"), "CLICLF", "N"))

            Qy_F = Sel(Sql)

            For Each Dr In Qy_F.Tables(0).Rows
                Dr_Et = Dr

                ' CLF rows skip the duplicate check, so several classifications for the same
                ' client each add their own row.
                Dr_Ds = Qy_Ds.Tables(0).NewRow

                Dr_Ds("CLIL06") = dr_cli("CODCLI")
                Dr_Ds("FAML06") = Dr_Et("FAMCLF")
                Dr_Ds("ARTL06") = "-"   '--- A nivel de clasificacion no hay art
                Dr_Ds("TIPL06") = Tabla
                Dr_Ds("DT1L06") = Dr_Et("DT1CLF")
                Dr_Ds("DT2L06") = Dr_Et("DT2CLF")
                Dr_Ds("DT3L06") = Dr_Et("DT3CLF")
                Dr_Ds("TIPSUBL06") = "CLF"

                QuitarNulos(Dr_Ds)

                Qy_Ds.Tables(0).Rows.Add(Dr_Ds)

                Dr_Et = Nothing
            Next

        Next

        ' The schema is written on every run to the same path under AppDrive and replaces the
        ' previous file.
        Qy_Ds.WriteXmlSchema(AppDrive & "\WSOFYS-7\L06.XSD")

        ' PDF export runs only when both a report format and a PDF path are given. The dataset is
        ' handed over through Ds_Comun because Exportar_Listado is not passed it as an argument.
        If Not Nada(Formato_rpt) And Not Nada(Fichero_Pdf) Then
            Ds_Comun = Qy_Ds
            Exportar_Listado("PDF", Formato_rpt, Fichero_Pdf, False, "", "", "", "", "", TarifaPlana)
        End If

        ' An explicit Fichero_Excel is used as given. Otherwise EXPORTDIR has "!DIR" replaced by
        ' Glo_Path, a trailing backslash removed, and "\TARIFA.XLS" appended. For example,
        ' "!DIR\EXP\" with Glo_Path "C:\APP" gives "C:\APP\EXP\TARIFA.XLS".
        If Exporta_Excel = "S" Then
            If Fichero_Excel <> "" Then
                Fich_Art = Fichero_Excel
            Else
                Fich_Art = Par("EXPORTDIR")
                Fich_Art = Replace(Fich_Art, "!DIR", Glo_Path, , , CompareMethod.Binary)
                If Mid(Fich_Art, Len(Fich_Art), 1) = "\" Then
                    Fich_Art = Mid(Fich_Art, 1, Len(Fich_Art) - 1)
                End If

                Fich_Art = Fich_Art & "\TARIFA.XLS"

                ' For one Empresa setting and one user name, a fixed path is proposed and can be
                ' edited in an InputBox before use.
                If Empresa("BELDERIX") And UCase(Glo_Usu) = "MARTA" Then
                    Fich_Art = "C:\MARTA\TARIFA.XLS"
                    Fich_Art = InputBox("Indique ubicacion", "UBICACIÓN", Fich_Art)
                End If

                ' The chosen path is written back to the ByRef argument so the caller knows where
                ' the file went.
                Fichero_Excel = Fich_Art
            End If
            ' For one Empresa setting, no file is written and only a message is shown.
            If Empresa("DATOS7") Then
                MsgBox("DESACTIVADO EN DATOS 7 PARA PRUEBAS LUCÍA")
            Else
                ' Any existing file at the target path is deleted before the export writes a new
                ' one.
                If Existe_fic(Fich_Art) Then
                    Kill(Fich_Art)
                End If
                Sql = ""

                ' The header list and the column list are matched by position, eight entries each,
                ' so any change must be made to both.
                Exportar_Tabulaciones(Fich_Art, Qy_Ds, Abre_Excel, "Artículo,EAN,Descripción,Envase,Precio,Descuento,Fecha Mod.,Iva" _
                              , "ARTL06,EANL06,DESL06,ENVL06,PREL06,DT1L06,FMODCLNL06,PIVAL06")
            End If
        End If

        Rnormal()

        ' The DataSet is returned whether or not either export ran.
        Return Qy_Ds

    End Function

End Class
