' Drives up to ten status-light buttons on the form and prepares manufacturing-need data from
' stock and order lines. Actualiza_Semaforos reads each button's configuration, gets a number
' through Valor_Semaforo and picks one of three images by comparing that number with two
' thresholds. Comprueba_Fabricacion_Necesidad writes per-warehouse shortfalls to NECFAB.
' Comprueba_Fabricacion_Cpc builds an in-memory material table and returns order lines through its
' ByRef datasets. Comprueba_Fabricacion_Cpc_Existencias writes order lines and running material
' totals to WCFADPC and WCFAMAT. The NECFAB, WCFADPC and WCFAMAT routines first delete the current
' Glo_Usu rows, so each run replaces that user's earlier result.
Imports Prinerex.Comun_Publico.Datos
Imports Prinerex.Comun_Publico.Perifericos
Imports Prinerex.Version7
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "Semáforos"
    ''' <summary>
    ''' Refreshes buttons SEM01 to SEM10. A button is shown only when it exists, its parameter of
    ''' the same name is filled and Get_CfgSem finds that configuration. Otherwise it is hidden or,
    ''' if absent, skipped.
    ''' </summary>
    Private Sub Actualiza_Semaforos()
        Dim I As Short
        Dim WDSSem As DataSet = Nothing
        Dim WValor As Double
        Dim WAviso As Boolean = False
        Dim WNulo As Boolean
        ' Rarena is paired with Rnormal after the loop, so every path through the loop must still
        ' reach that call.
        Rarena()
        For I = 1 To 10
            ' Format(I, "00") zero-pads the counter, so I = 3 gives SEM03. The same name is used
            ' for the button and for the parameter holding its configuration code.
            If Not Existe_Boton("SEM" & Format(I, "00")) Then Continue For
            If Nada(Par("SEM" & Format(I, "00")), False) Then
                Boton("SEM" & Format(I, "00")).Visible = False
                Continue For
            End If
            ' WNulo is set when the configuration is not found, and the button is then hidden
            ' rather than filled.
            WDSSem = Get_CfgSem(WNulo, Par("SEM" & Format(I, "00")), "CODCFGSEM,DESCFGSEM,MENCFGSEM,ACCCFGSEM,CONCFGSEM,AMACFGSEM,ROJCFGSEM", False)
            If WNulo Then
                Boton("SEM" & Format(I, "00")).Visible = False
                Continue For
            End If
            ' Records that at least one light is shown, which later decides whether ACTUASEM stays
            ' visible.
            WAviso = True
            Boton("SEM" & Format(I, "00")).Text = WDSSem.Tables(0).Rows(0)("MENCFGSEM")
            Boton("SEM" & Format(I, "00")).Acc = WDSSem.Tables(0).Rows(0)("ACCCFGSEM")
            ' CONCFGSEM holds the condition evaluated by Valor_Semaforo. An empty condition yields
            ' 0, which is below any positive AMACFGSEM threshold.
            WValor = Valor_Semaforo(WDSSem.Tables(0).Rows(0)("CONCFGSEM"))
            ToolTip1.SetToolTip(Boton("SEM" & Format(I, "00")), WDSSem.Tables(0).Rows(0)("DESCFGSEM"))
            Boton("SEM" & Format(I, "00")).TextAlign = ContentAlignment.MiddleRight
            ' The value falls into one of three bands. For example, with AMACFGSEM = 10 and
            ' ROJCFGSEM = 20, a value of 5 gets T_ver, 15 gets T_ama and 20 or more gets T_roj.
            If WValor < Valor(WDSSem.Tables(0).Rows(0)("AMACFGSEM")) Then
                Dim DecodeImage() As Byte = Convert.FromBase64String(T_ver)
                Dim MyStream As New MemoryStream()
                MyStream.Write(DecodeImage, 0, DecodeImage.Length)
                Boton("SEM" & Format(I, "00")).Image = Image.FromStream(MyStream, True, False)
                Boton("SEM" & Format(I, "00")).ImageAlign = ContentAlignment.MiddleLeft
            End If
            If WValor >= Valor(WDSSem.Tables(0).Rows(0)("AMACFGSEM")) And WValor < Valor(WDSSem.Tables(0).Rows(0)("ROJCFGSEM")) Then
                Dim DecodeImage() As Byte = Convert.FromBase64String(T_ama)
                Dim MyStream As New MemoryStream()
                MyStream.Write(DecodeImage, 0, DecodeImage.Length)
                Boton("SEM" & Format(I, "00")).Image = Image.FromStream(MyStream, True, False)
                Boton("SEM" & Format(I, "00")).ImageAlign = ContentAlignment.MiddleLeft
            End If
            ' These checks run in order without Else. If ROJCFGSEM were below AMACFGSEM, a value
            ' between them would match both the first and this block, and this later image would
            ' win.
            If WValor >= Valor(WDSSem.Tables(0).Rows(0)("ROJCFGSEM")) Then
                Dim DecodeImage() As Byte = Convert.FromBase64String(T_roj)
                Dim MyStream As New MemoryStream()
                MyStream.Write(DecodeImage, 0, DecodeImage.Length)
                Boton("SEM" & Format(I, "00")).Image = Image.FromStream(MyStream, True, False)
                Boton("SEM" & Format(I, "00")).ImageAlign = ContentAlignment.MiddleLeft
            End If
            Boton("SEM" & Format(I, "00")).Visible = True

        Next
        ' Botón de actualización
        If Not WAviso And Existe_Boton("ACTUASEM") Then
            ' This code only ever hides ACTUASEM. It stays as it was when any light is shown.
            Boton("ACTUASEM").Visible = False
        End If
        Rnormal()
        If WDSSem IsNot Nothing Then
            WDSSem.Dispose()
            WDSSem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Turns a configured condition into one number: the first column of the first row of its
    ''' result set.
    ''' </summary>
    Private Function Valor_Semaforo(Condicion As String) As Double
        Dim WDSsem As DataSet
        Dim WValor As Double
        If Nada(Condicion, False) Then Return 0
        ' Field names in the condition are rewritten by Traduce_Campos before the text is run
        ' through Sel.
        Condicion = Traduce_Campos(Condicion, False)
        WDSsem = Sel(Condicion, "", "", False, False, "", "", False)
        ' With no table or no row, WValor keeps its default of 0, so an empty result counts the
        ' same as a zero value.
        If WDSsem.Tables.Count > 0 AndAlso WDSsem.Tables(0).Rows.Count > 0 Then WValor = Valor(WDSsem.Tables(0).Rows(0)(0))
        WDSsem.Dispose()
        WDSsem = Nothing
        Return WValor
    End Function
#End Region

#Region "COMPRUEBA NECESIDAD PARA FABRICACIÓN"
    ''' <summary>
    ''' Fills NECFAB for the current user with articles that are below their minimum or have
    ''' negative weight, limited by article, family and material ranges.
    ''' </summary>
    Public Sub Comprueba_Fabricacion_Necesidad(ArtIni As String, ArtFin As String, FamIni As String, FamFin As String, MatIni As String, MatFin As String)
        Dim WNecMat As DataSet
        Dim WRow, WRowNec As DataRow
        Dim WTabMat As New DataTable
        'Borra la tabla del usuario
        Sql("DELETE FROM NECFAB WHERE USUNECFAB = '" & Replace(Glo_Usu, "'", "''") & "'", "", False, True)
        'Ponemos los materiales que tengan negativo el pr_kar a disponer de la tabla
        WNecMat = Sel("SELECT ARTARA,MAX(DESART) AS DESART,ALMARA,SUM(ENTARA-SALARA+PSPARA-PSCARA-MINARA) AS NECCNECFAB, SUM(PESARA+PSPPARA-PSCPARA) AS NECPNECFAB FROM ARA INNER JOIN ART ON ARTARA = CODART INNER JOIN (SELECT DISTINCT ARTDES FROM DES WHERE " & Quita_and(Construct(MatIni & ":" & MatFin, "MATDES", "A", False)) & " ) X ON ARTARA = X.ARTDES WHERE INVART = 'S' AND (ENTARA-SALARA+PSPARA-PSCARA < MINARA OR PESARA+PSPPARA-PSCPARA < 0) " & Construct(ArtIni & ":" & ArtFin, "CODART", "A", False) & Construct(FamIni & ":" & FamFin, "FAMART", "A", False) & " GROUP BY ARTARA, ALMARA ", "", "", False, False, "", "", False)
        ' The query keeps only inventoried articles (INVART = 'S') that are used as ARTDES in DES
        ' for the material range. It groups them by article and warehouse, summing
        ' ENTARA-SALARA+PSPARA-PSCARA-MINARA as quantity and PESARA+PSPPARA-PSCPARA as weight.
        For Each WRow In WNecMat.Tables(0).Rows
            WRowNec = New_row("NECFAB")
            ' Each new code is one above the current maximum, read again per row, so codes rise by
            ' one for each inserted row.
            WRowNec("CODNECFAB") = 1 + Max_Campo("NECFAB", "CODNECFAB", "", "")
            WRowNec("USUNECFAB") = Glo_Usu
            WRowNec("ARTNECFAB") = WRow("ARTARA")
            WRowNec("DESNECFAB") = WRow("DESART")
            WRowNec("ALMNECFAB") = WRow("ALMARA")
            ' The summed balance is negative when short, so it is negated and floored at 0. For
            ' example, entries 10, exits 4, PSP 0, PSC 2 and minimum 10 give -6, stored as 6. The
            ' FAB columns start equal to the needs.
            WRowNec("NECCNECFAB") = Math.Max(0, -Valor(WRow("NECCNECFAB")))
            WRowNec("FABCNECFAB") = Math.Max(0, -Valor(WRow("NECCNECFAB")))
            ' An article can qualify on quantity alone. A positive weight then gives 0 here.
            WRowNec("NECPNECFAB") = Math.Max(0, -Valor(WRow("NECPNECFAB")))
            WRowNec("FABPNECFAB") = Math.Max(0, -Valor(WRow("NECPNECFAB")))


            Graba("NECFAB", WRowNec, "A", "", False, "", "", "", "", "")
        Next
    End Sub

    ''' <summary>
    ''' Builds a material table in WNecMat from the need totals of Necesidades_Cpc, then returns
    ''' order lines in WNecArt. Both datasets are passed ByRef and WNecArt is overwritten twice.
    ''' </summary>
    Public Sub Comprueba_Fabricacion_Cpc(ByRef WNecMat As DataSet, ByRef WNecArt As DataSet, FecIni As String, FecFin As String, _
                                         CliIni As String, CliFin As String, DieIni As String, DieFin As String, _
                                         ArtIni As String, ArtFin As String, PriCli As String, FamIni As String, FamFin As String, MatIni As String, MatFin As String, FeeIni As String, FeeFin As String, AgeIni As String, AgeFin As String, TipCliIni As String, TipCliFin As String, NumIni As String, NumFin As String)
        'Comprueba la fabricación auto que se tiene que hacer con un listado en pantalla por materiales para luego se graban al asentar
        Dim WRow, WRowNec As DataRow
        Dim WTabMat As New DataTable
        'Tabla necesidades por material
        WNecArt = Necesidades_Cpc(FecIni, FecFin, CliIni, CliFin, DieIni, DieFin, ArtIni, ArtFin, PriCli, FamIni, FamFin, MatIni, MatFin, FeeIni, FeeFin, AgeIni, AgeFin, TipCliIni, TipCliFin, NumIni, NumFin)
        'Cabecera 
        WTabMat = New DataTable
        ' The new table is named "Table" and appended to WNecMat. WNecMat must already be a
        ' DataSet when this method is called, because Tables.Add is called on it.
        WTabMat.TableName = "Table"
        Dim column As New DataColumn
        column.DataType = Type.GetType("System.String")
        column.ColumnName = "CODART"
        column.MaxLength = 20
        WTabMat.Columns.Add(column)
        column = New DataColumn
        column.DataType = Type.GetType("System.String")
        column.ColumnName = "DESART"
        column.MaxLength = 65
        WTabMat.Columns.Add(column)
        column = New DataColumn
        column.DataType = Type.GetType("System.Double")
        column.ColumnName = "EXIST"
        WTabMat.Columns.Add(column)
        column = New DataColumn
        column.DataType = Type.GetType("System.Double")
        column.ColumnName = "PESO"
        WTabMat.Columns.Add(column)
        column = New DataColumn
        column.DataType = Type.GetType("System.Double")
        column.ColumnName = "NECES"
        WTabMat.Columns.Add(column)
        column = New DataColumn
        column.DataType = Type.GetType("System.Double")
        column.ColumnName = "UNIPED"
        WTabMat.Columns.Add(column)
        column = New DataColumn
        column.DataType = Type.GetType("System.Double")
        column.ColumnName = "UNIPOS"
        WTabMat.Columns.Add(column)
        WNecMat.Tables.Add(WTabMat)
        'Insertar en la tabla de cabecera
        Dim WNecWNecMat As Double
        Dim WPedWNecMat As Double
        Dim WAgru As String = ""
        ' When Empresa("DRARETO") is true, articles whose first two characters are in the listed
        ' codes are left out of the scan.
        If Empresa("DRARETO") Then WAgru = " WHERE SUBSTRING(CODART,1,2) NOT IN ('01','02','03','04','05','06','07','22','23','24','25','26','27','28','29','30')"
        ' PESOTEO comes from the database function FN_PESO_TEO and fills the PESO column.
        Dim WBucArt As DataSet = Sel("SELECT CODART,DESART,ENTART,SALART,PSPART,PSCART,KOUART, DBO.FN_PESO_TEO(CODART,0) AS PESOTEO FROM ART " & WAgru, "", "", False, False, "", "", False)
        Dim Insertar As Boolean
        For Each WRow In WBucArt.Tables(0).Rows
            ' Sums the need and order quantities over WNecArt rows whose MATL68 equals this
            ' article code.
            WNecWNecMat = Version7.Total_Ds(WNecArt, "CANMATL68", "MATL68 = '" & WRow("CODART") & "'", 2)
            WPedWNecMat = Version7.Total_Ds(WNecArt, "CANPEDL68", "MATL68 = '" & WRow("CODART") & "'", 2)
            Insertar = False
            ' A row is added when both totals are non-zero. When Empresa("DRARETO") is true, it is
            ' also added whenever any WNecArt row mentions the material, even with zero totals.
            If Empresa("DRARETO") AndAlso UBound(WNecArt.Tables(0).Select("MATL68 = '" & WRow("CODART") & "'")) <> -1 Then Insertar = True
            If (WNecWNecMat <> 0 And WPedWNecMat <> 0) Or Insertar Then
                WRowNec = WNecMat.Tables(0).NewRow
                With WRowNec
                    .Item("CODART") = WRow("CODART")
                    .Item("DESART") = WRow("DESART")
                    ' Stock is entries minus exits plus PSPART minus PSCART.
                    .Item("EXIST") = Valor(WRow("ENTART") - WRow("SALART") + WRow("PSPART") - WRow("PSCART"))
                    .Item("PESO") = Valor(WRow("PESOTEO"))
                    .Item("NECES") = WNecWNecMat
                    .Item("UNIPED") = WPedWNecMat
                    ' UNIPOS scales the weight (KOUART = "K") or the stock by ordered/needed. For
                    ' example, EXIST 50, NECES 20 and UNIPED 10 give 25. With NECES = 0 the column
                    ' is left unset before QuitarNulos.
                    If WNecWNecMat <> 0 Then
                        If WRow("KOUART") = "K" Then
                            .Item("UNIPOS") = .Item("PESO") * (WPedWNecMat / WNecWNecMat)
                        Else
                            .Item("UNIPOS") = .Item("EXIST") * (WPedWNecMat / WNecWNecMat)
                        End If
                    End If
                    QuitarNulos(WRowNec, True, False, "")
                    WNecMat.Tables(0).Rows.Add(WRowNec)
                End With
            End If
        Next
        ' The returned WNecArt is replaced by the order lines from Lineas_DPC_Fabricacion, called
        ' with "" where Comprueba_Fabricacion_Cpc_Existencias passes "S". The caller therefore
        ' does not get back the need rows used above.
        WNecArt = Lineas_DPC_Fabricacion(FecIni, FecFin, CliIni, CliFin, DieIni, DieFin, ArtIni, ArtFin, PriCli, FamIni, FamFin, FeeIni, FeeFin, "", AgeIni, AgeFin, TipCliIni, TipCliFin, NumIni, NumFin)
    End Sub
    ''' <summary>
    ''' Copies order lines into WCFADPC and keeps per-material running needs in WCFAMAT. When Stock
    ''' is not "N", a line of a non-kit article is written only if its materials still have enough
    ''' stock after the lines before it.
    ''' </summary>
    Public Sub Comprueba_Fabricacion_Cpc_Existencias(ByRef WNecMat As DataSet, ByRef WNecArt As DataSet, FecIni As String, FecFin As String, _
                                                     CliIni As String, CliFin As String, DieIni As String, DieFin As String, _
                                                     ArtIni As String, ArtFin As String, PriCli As String, FamIni As String, FamFin As String, FeeIni As String, FeeFin As String, AgeIni As String, AgeFin As String, TipCliIni As String, TipCliFin As String, Stock As String, NumIni As String, NumFin As String)
        'Comprueba la fabricación auto que se tiene que hacer con un listado en pantalla por materiales hecho en la tabla temporal FACADPC para luego se graban al asentar
        Dim WDsLineas, Wds, WdsX, WdsArt, WDSDes As DataSet, WrowArt, WRowMat As DataRow
        Dim WTabMat As New DataTable
        Dim WExist As Double
        Dim Rncep As Boolean
        Dim WNulo As Boolean
        'Borra las tablas del usuario
        Sql("DELETE FROM WCFADPC WHERE USUWCFADPC = '" & Replace(Glo_Usu, "'", "''") & "'", "", False, True)
        Sql("DELETE FROM WCFAMAT WHERE USUWCFAMAT = '" & Replace(Glo_Usu, "'", "''") & "'", "", False, True)
        'Las líneas del dpc
        WDsLineas = Lineas_DPC_Fabricacion(FecIni, FecFin, CliIni, CliFin, DieIni, DieFin, ArtIni, ArtFin, PriCli, FamIni, FamFin, FeeIni, FeeFin, "S", AgeIni, AgeFin, TipCliIni, TipCliFin, NumIni, NumFin)
        ' Ahora recorremos las líneas
        Dim wrowdes As DataRow
        ' Lines are handled in the order Lineas_DPC_Fabricacion returns them. Earlier lines claim
        ' stock first, so that order decides which lines pass.
        For Each WROW As DataRow In WDsLineas.Tables(0).Rows
            WrowArt = New_row("WCFADPC")
            WrowArt("USUWCFADPC") = Glo_Usu
            WrowArt("DOCWCFADPC") = WROW("DOCDPC")
            WrowArt("TIPWCFADPC") = WROW("TIPDPC")
            WrowArt("CDCWCFADPC") = WROW("CDCDPC")
            WrowArt("LINWCFADPC") = WROW("LINDPC")
            WrowArt("CLIWCFADPC") = WROW("CLICPC")
            WrowArt("NOMWCFADPC") = WROW("NOMCLI")
            WrowArt("FECWCFADPC") = WROW("FECCPC")
            WrowArt("FEEWCFADPC") = WROW("FEECPC")
            WrowArt("CODWCFADPC") = WROW("CODDPC")
            WrowArt("DESWCFADPC") = WROW("DESDPC")
            WrowArt("CANWCFADPC") = WROW("CANDPC")
            WrowArt("PESWCFADPC") = WROW("PESO")
            WrowArt("VOLWCFADPC") = WROW("VOLUMEN")
            WrowArt("TOTWCFADPC") = WROW("TOTDPC")
            WrowArt("SELWCFADPC") = "S"

            QuitarNulos(WrowArt, True, False, "")
            ' Reset per line. Any material of this line that runs short turns it to False.
            Rncep = True
            'Comprueba si es kit o si es artículo o materia
            WdsArt = Sel("SELECT CODART, DESART, ISNULL(AGRSNART,'') AS AGRSNART, INVART, ENTART, SALART FROM ART WHERE CODART = '" & Replace(WrowArt("CODWCFADPC").ToString(), "'", "''") & "'", "", "", False, False, "", "", False)
            ' AGRSNART = "S" goes to the last branch. Other articles are split by whether
            ' LINRELDPC is empty.
            If WdsArt.Tables(0).Rows(0)("AGRSNART") <> "S" Then
                If Nada(WROW("LINRELDPC"), True) Then
                    ' With LINRELDPC empty, the article's components are read from Get_Des_All and
                    ' each inventoried component is checked against WCFAMAT.
                    WDSDes = Get_Des_All(WNulo, WrowArt("CODWCFADPC"), "0", "0", "", "*", False)
                    ' Ahora recorremos las líneas
                    For Each wrowdes In WDSDes.Tables(0).Rows
                        Wds = Get_Art(WNulo, wrowdes("MATDES"), "INVART,ENTART,SALART", False)
                        If Wds.Tables(0).Rows(0)("INVART") = "S" Then
                            ' Comprobar si está el material en la tabla de materiales
                            WdsX = Sel("SELECT * FROM WCFAMAT WHERE USUWCFAMAT = '" & Replace(Glo_Usu, "'", "''") & "' AND CODWCFAMAT = '" & Replace(wrowdes("MATDES").ToString(), "'", "''") & "'", "", "", False, False, "", "", False)
                            ' WCFAMAT holds one row per user and material. The first line that
                            ' uses a material creates the row; later lines reuse it and add to
                            ' NECWCFAMAT.
                            If WdsX.Tables(0).Rows.Count = 0 Then
                                'No está. Hay que insertar la fila en tabla WCFAMAT
                                WRowMat = New_row("WCFAMAT")
                                WRowMat("USUWCFAMAT") = Glo_Usu
                                WRowMat("CODWCFAMAT") = wrowdes("MATDES")
                                WRowMat("DESWCFAMAT") = wrowdes("DESDES")
                                ' Available stock is taken once, when the material row is first
                                ' created, as entries minus exits.
                                WRowMat("EXIWCFAMAT") = Wds.Tables(0).Rows(0)("ENTART") - Wds.Tables(0).Rows(0)("SALART")
                                QuitarNulos(WRowMat, True, False, "")
                            Else
                                'Existe. La cogemos
                                WRowMat = WdsX.Tables(0).Rows(0)
                            End If
                            ' The need is the line quantity times the component quantity per unit.
                            WExist = WROW("CANDPC") * wrowdes("CANDES")
                            ' For example, with stock 10, a first line needing 6 passes (0 + 6 is
                            ' not above 10). A second line needing 6 fails (6 + 6 = 12). Its need
                            ' is still added, so later lines see 12.
                            If Wds.Tables(0).Rows(0)("INVART") = "S" And WRowMat("EXIWCFAMAT") < WRowMat("NECWCFAMAT") + WExist Then
                                Rncep = False
                            End If
                            WRowMat("NECWCFAMAT") = WRowMat("NECWCFAMAT") + WExist
                            Graba("WCFAMAT", WRowMat, "", "", False, "", "", "", "", "")
                        End If
                    Next
                    ' The line is written when all its materials were covered, or always when
                    ' Stock is "N".
                    If Rncep Or Stock = "N" Then
                        Graba("WCFADPC", WrowArt, "", "", False, "", "", "", "", "")
                    End If
                Else
                    ' Estamos con una materia
                    If WdsArt.Tables(0).Rows(0)("INVART") = "S" Then
                        ' Comprobar si está el material en la tabla de materiales
                        WdsX = Sel("SELECT * FROM WCFAMAT WHERE USUWCFAMAT = '" & Replace(Glo_Usu, "'", "''") & "' AND CODWCFAMAT = '" & Replace(WrowArt("CODWCFADPC").ToString(), "'", "''") & "'", "", "", False, False, "", "", False)
                        If WdsX.Tables(0).Rows.Count = 0 Then
                            'No está. Hay que insertar la fila en tabla WCFAMAT
                            WRowMat = New_row("WCFAMAT")
                            WRowMat("USUWCFAMAT") = Glo_Usu
                            WRowMat("CODWCFAMAT") = WdsArt.Tables(0).Rows(0)("CODART")
                            WRowMat("DESWCFAMAT") = WdsArt.Tables(0).Rows(0)("DESART")
                            WRowMat("EXIWCFAMAT") = WdsArt.Tables(0).Rows(0)("ENTART") - WdsArt.Tables(0).Rows(0)("SALART")
                            QuitarNulos(WRowMat, True, False, "")
                        Else
                            'Existe. La cogemos
                            WRowMat = WdsX.Tables(0).Rows(0)
                        End If
                        WExist = WROW("CANDPC")
                        If WdsArt.Tables(0).Rows(0)("INVART") = "S" And WRowMat("EXIWCFAMAT") < WRowMat("NECWCFAMAT") + WExist Then
                            Rncep = False
                        End If
                        WRowMat("NECWCFAMAT") = WRowMat("NECWCFAMAT") + WExist
                        Graba("WCFAMAT", WRowMat, "", "", False, "", "", "", "", "")
                    End If
                End If
            Else
                ' Kit lines (AGRSNART = "S") never change Rncep, so Stock has no effect. Only an
                ' empty LINRELDPC decides whether the line is written.
                If Rncep Or Stock = "N" Then
                    If Nada(WROW("LINRELDPC"), True) Then
                        Graba("WCFADPC", WrowArt, "", "", False, "", "", "", "", "")
                    End If
                End If
            End If
        Next
    End Sub

#End Region


End Class
