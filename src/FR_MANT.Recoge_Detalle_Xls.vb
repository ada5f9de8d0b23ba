' Imports detail lines from an Excel sheet into the form's line grid for the document suffix Ddc,
' filling the same on-screen controls a user would type into. It first settles the line being
' edited, loads the workbook, checks column order and presence, renames headers, and adds derived
' columns (article code from EAN or lot, unit type, and stock split into quantity or weight). Each
' sheet row then gets a new grid line. Matching cells are copied into controls, the code and
' quantity actions are fired, the price is recomputed when the sheet has none, and the line is
' saved. The Procesando_Bucle flag is raised for the duration of the row loop. The routine opens
' with Rarena and finishes with Rnormal after inserting a final empty line.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ddc is appended to every column and control name, so with "DAP" the code column is CODDAP
    ''' and the quantity column CANDAP. CliPro is concatenated unquoted into the CLN queries.
    ''' </summary>
    Public Sub Recoge_Detalle_Xls(ByVal Fichero As String, ByVal Ddc As String, ByVal CliPro As String)
        Dim Ds As DataSet, Ds2 As DataSet
        Dim Campo_Detalle As DataColumn, Campos_Detalle() As String
        Dim Dr As DataRow
        Dim A As Short, B As Short, Lin As Integer, Campos() As String
        Dim Cliente As String
        Dim Vprv As Double, Vdt1 As Double, Vdt2 As Double, Vdt3 As Double, VpvpL As Double, Hay_Iva As Boolean
        Dim Linea As DataRow
        Dim Art_no_Existe As Boolean
        Dim CantidadDAP As Double

        Rarena()

        ' An EorP of "E" selects the CLI prefix and the CPEDIE control, and any other value
        ' selects PRO and CPEDIP. These names later pick the header controls that are passed to
        ' Precios.
        Dim EorP As String = Set_Eor(Ddc)
        Dim Fic_Cab As String = Set_Fic_Cab(Ddc, EorP)
        Dim CampoPv As String
        If EorP = "E" Then
            Cliente = "CLI" : CampoPv = "CPEDIE"
        Else
            Cliente = "PRO" : CampoPv = "CPEDIP"
        End If

        ' The line currently being edited in grid Gi(Ddc) is saved if it is valid, and cancelled
        ' if it is invalid or fails to save, so the import starts without a half-edited line.
        Graba_Grids()
        If Linea_ok(Gi(Ddc)) Then
            If Not Graba_Detalle(Gi(Ddc)) Then
                Cancela_Detalle(Gi(Ddc))
            End If
        Else
            Cancela_Detalle(Gi(Ddc))
        End If

        ' A Nothing result ends the import without a message, and a DataSet with no tables shows
        ' an error. Only table 0 is used from here on.
        Ds = Excel_Ds(Fichero)
        If Ds Is Nothing Then Exit Sub
        If Ds.Tables.Count = 0 Then MsgBox("ERROR al cargar excel") : Exit Sub

        'Este control por si hay que renombrar las columnas de Excel. Regresar el texto Sre con el nombre del fichero
        If Ds.Tables(0).Columns.IndexOf("CANACT" & Ddc) <> -1 Then
            ' These checks apply only when a CANACT column exists. ALM, LOT and COD, when present,
            ' must sit to its left, and only the first offender in that order is reported.
            ' Example: headers COD, CANACT, ALM give CANACT index 1 < ALM index 2, so the import
            ' stops with the ALM warning.
            If Ds.Tables(0).Columns.IndexOf("ALM" & Ddc) <> -1 AndAlso Ds.Tables(0).Columns.IndexOf("CANACT" & Ddc) < Ds.Tables(0).Columns.IndexOf("ALM" & Ddc) Then
                MsgBox("AVISO: La columna ALM" & Ddc & " tiene que estar antes que la columna CANACT" & Ddc)
                Exit Sub
            ElseIf Ds.Tables(0).Columns.IndexOf("LOT" & Ddc) <> -1 AndAlso Ds.Tables(0).Columns.IndexOf("CANACT" & Ddc) < Ds.Tables(0).Columns.IndexOf("LOT" & Ddc) Then
                MsgBox("AVISO: La columna LOT" & Ddc & " tiene que estar antes que la columna CANACT" & Ddc)
                Exit Sub
            ElseIf Ds.Tables(0).Columns.IndexOf("COD" & Ddc) <> -1 AndAlso Ds.Tables(0).Columns.IndexOf("CANACT" & Ddc) < Ds.Tables(0).Columns.IndexOf("COD" & Ddc) Then
                MsgBox("AVISO: La columna COD" & Ddc & " tiene que estar antes que la columna CANACT" & Ddc)
                Exit Sub
            End If
        End If

        ' The SRE control gets the workbook's name only if it is still empty and
        ' Empresa("TALSAVIO") is false.
        If Texto("SRE" & Fic).Text = "" AndAlso Not Empresa("TALSAVIO") Then Texto("SRE" & Fic).Text = Nombre_Fichero(Fichero)

        ' Both lists start out identical, so the renaming below changes nothing unless Ddc is
        ' "DPC" and both XLS parameters are filled. In that case a header equal to
        ' Campos_Detalle(B) is renamed to Campos(B) at the same index.
        Campos = Get_Campos()
        Campos_Detalle = Get_Campos()
        If Ddc = "DPC" AndAlso (Not Nada(Par("XLS" & Ddc & "N")) And Not Nada(Par("XLS" & Ddc & "S"))) Then
            Campos = Get_Campos(Par("XLS" & Ddc & "N"))
            Campos_Detalle = Get_Campos(Par("XLS" & Ddc & "S"))
        End If

        'Hace equivalencias de los nombres de campos
        For A = 0 To Ds.Tables(0).Columns.Count - 1
            ' Index 0 is never mapped, and Campos_Detalle must have at least as many entries as
            ' Campos because B runs to UBound(Campos).
            For B = 1 To UBound(Campos)
                ' The comparison ignores case, so a header "cantidad" matches an entry "CANTIDAD".
                If UCase(Ds.Tables(0).Columns(A).ColumnName) = UCase(Campos_Detalle(B)) Then
                    Ds.Tables(0).Columns(A).ColumnName = Campos(B)
                End If
            Next

        Next

        ' On stock screens for DAP, a row needs a code or EAN column plus one of CANACT, CAN or
        ' STOCK. A LOT column on its own is also accepted.
        If Ddc = "DAP" And Mid(Pantalla, 1, 5) = "M-STO" Then 'Traer el stock con dos formatos
            If ((Ds.Tables(0).Columns.IndexOf("COD" & Ddc) = -1 And Ds.Tables(0).Columns.IndexOf("EANART") = -1) Or (Ds.Tables(0).Columns.IndexOf("CANACT" & Ddc) = -1 And Ds.Tables(0).Columns.IndexOf("CAN" & Ddc) = -1 And Ds.Tables(0).Columns.IndexOf("STOCK") = -1)) AndAlso Ds.Tables(0).Columns.IndexOf("LOT" & Ddc) = -1 Then
                MsgBox("AVISO: La hoja1 de Excel tiene que tener al menos las columnas CODDAP y CANACTDAP o CANDAP o STOCK / También puede poner sólo LOTDAP")
                Exit Sub 'Salir si no tiene todos columnas imprescindibles para ACTPRODUCTOS
            End If

            ' In fruit-and-vegetable mode a one-character KOU column is added from each article's
            ' KOUART. Codes not found in ART default to "K".
            If Glo_FrutasVerduras And Ds.Tables(0).Columns.IndexOf("CODDAP") <> -1 And Ds.Tables(0).Columns.IndexOf("KOUDAP") = -1 Then 'KILOS o KILOS CAJA
                Campo_Detalle = New DataColumn
                Campo_Detalle.ColumnName = "KOU" & Ddc
                Campo_Detalle.DataType = Type.GetType("System.String")
                Campo_Detalle.ColumnName = "KOU" & Ddc
                Campo_Detalle.MaxLength = 1
                Ds.Tables(0).Columns.Add(Campo_Detalle)
                For Each Dr In Ds.Tables(0).Rows
                    Ds2 = Sel("SELECT KOUART FROM ART WHERE CODART = '" & Replace(Dr("CODDAP").ToString(), "'", "''") & "'")
                    If Ds2.Tables(0).Rows.Count = 0 Then
                        Dr("KOU" & Ddc) = "K"
                    Else
                        Dr("KOU" & Ddc) = Ds2.Tables(0).Rows(0)("KOUART")
                    End If
                Next
            End If
        Else
            ' Other screens need a code or EAN column together with CAN, unless the sheet carries
            ' SRECLN or PES. On failure the detected headers are listed so the user can rename
            ' them.
            If ((Ds.Tables(0).Columns.IndexOf("COD" & Ddc) = -1 And Ds.Tables(0).Columns.IndexOf("EANART") = -1) Or Ds.Tables(0).Columns.IndexOf("CAN" & Ddc) = -1) AndAlso (Ds.Tables(0).Columns.IndexOf("SRECLN") = -1 And Ds.Tables(0).Columns.IndexOf("PES" & Ddc) = -1) Then
                MsgBox("AVISO: La hoja1 de Excel tiene que tener al menos las columnas COD" & Ddc & " o EANART y CAN" & Ddc)
                Dim Nombr As String = "" 'Para ayudar a poner nombres correctos
                For A = 0 To Ds.Tables(0).Columns.Count - 1
                    Nombr = Nombr & Ds.Tables(0).Columns(A).ColumnName & " "
                Next
                If Not Nada(Nombr) Then MsgBox("COLUMNAS DETECTADAS: " & Nombr)
                Exit Sub 'Salir si no tiene todos columnas imprescindibles para ACTPRODUCTOS
            End If
        End If

        ' An EAN is translated to the first matching CODART. An unknown EAN gets "-", which is not
        ' blank, so the row still goes through the code lookup in the main loop.
        If Ds.Tables(0).Columns.IndexOf("COD" & Ddc) = -1 And Ds.Tables(0).Columns.IndexOf("EANART") <> -1 Then
            'cargar el codigo a partir del EAN
            Campo_Detalle = New DataColumn
            Campo_Detalle.ColumnName = "COD" & Ddc
            Campo_Detalle.DataType = Type.GetType("System.String")
            Campo_Detalle.ColumnName = "COD" & Ddc
            Campo_Detalle.MaxLength = 15
            Ds.Tables(0).Columns.Add(Campo_Detalle)
            For Each Dr In Ds.Tables(0).Rows
                Ds2 = Sel("SELECT CODART FROM ART WHERE EANART = '" & Replace(Dr("EANART").ToString(), "'", "''") & "'")
                If Ds2.Tables(0).Rows.Count = 0 Then
                    Dr("COD" & Ddc) = "-"
                Else
                    Dr("COD" & Ddc) = Ds2.Tables(0).Rows(0)("CODART")
                End If
            Next
        End If

        ' The lot is resolved through ARA, preferring the row with the largest ENTARA-SALARA
        ' balance and then the largest PESARA. The warehouse is taken from ARA only when the sheet
        ' had no ALM column. An unknown lot gets "-" and the WAL parameter as its warehouse.
        If Ds.Tables(0).Columns.IndexOf("COD" & Ddc) = -1 And Ds.Tables(0).Columns.IndexOf("LOT" & Ddc) <> -1 Then
            'cargar el codigo a partir del LOTE
            Campo_Detalle = New DataColumn
            Campo_Detalle.ColumnName = "COD" & Ddc
            Campo_Detalle.DataType = Type.GetType("System.String")
            Campo_Detalle.ColumnName = "COD" & Ddc
            Campo_Detalle.MaxLength = 15
            Ds.Tables(0).Columns.Add(Campo_Detalle)
            Dim Sin_Alm As Boolean = Ds.Tables(0).Columns.IndexOf("ALM" & Ddc) = -1
            If Ds.Tables(0).Columns.IndexOf("ALM" & Ddc) = -1 Then 'Crear la columna ALM si no existe
                Campo_Detalle = New DataColumn
                Campo_Detalle.ColumnName = "ALM" & Ddc
                Campo_Detalle.DataType = Type.GetType("System.Double")
                Campo_Detalle.ColumnName = "ALM" & Ddc
                Ds.Tables(0).Columns.Add(Campo_Detalle)
            End If
            For Each Dr In Ds.Tables(0).Rows
                Ds2 = Sel("SELECT ARTARA, ALMARA FROM ARA WHERE LOTARA = '" & Replace(Dr("LOT" & Ddc).ToString(), "'", "''") & "' ORDER BY ENTARA-SALARA DESC, PESARA DESC")
                If Ds2.Tables(0).Rows.Count = 0 Then
                    Dr("COD" & Ddc) = "-"
                    If Sin_Alm Then Dr("ALM" & Ddc) = Par("WAL")
                Else
                    Dr("COD" & Ddc) = Ds2.Tables(0).Rows(0)("ARTARA")
                    If Sin_Alm Then Dr("ALM" & Ddc) = Ds2.Tables(0).Rows(0)("ALMARA")
                End If
            Next
        End If

        ' Here Pantalla must equal "M-STO" exactly, whereas the DAP checks above only test the
        ' prefix. STOCK is split by KOUART: "K" articles get it as weight and all others as units.
        ' Articles missing from ART leave both new cells null.
        If Pantalla = "M-STO" Then
            ' When SRECAP reads "STOCK", the value goes to CANDAP/PESDAP; otherwise it goes to the
            ' CANACTDAP/PESACTDAP pair. Either way it happens only if neither target column
            ' already exists.
            If Texto("SRECAP").Text = "STOCK" Then
                If Ds.Tables(0).Columns.IndexOf("STOCK") <> -1 And Ds.Tables(0).Columns.IndexOf("CANDAP") = -1 And Ds.Tables(0).Columns.IndexOf("PESDAP") = -1 Then
                    Campo_Detalle = New DataColumn
                    Campo_Detalle.DataType = Type.GetType("System.Double")
                    Campo_Detalle.ColumnName = "CANDAP" : Ds.Tables(0).Columns.Add(Campo_Detalle)
                    Campo_Detalle = New DataColumn
                    Campo_Detalle.DataType = Type.GetType("System.Double")
                    Campo_Detalle.ColumnName = "PESDAP" : Ds.Tables(0).Columns.Add(Campo_Detalle)
                    For Each Dr In Ds.Tables(0).Rows
                        Ds2 = Sel("SELECT KOUART FROM ART WHERE CODART = '" & Replace(Dr("CODDAP").ToString(), "'", "''") & "'")
                        If Ds2.Tables(0).Rows.Count > 0 Then
                            If Ds2.Tables(0).Rows(0)("KOUART") = "K" Then
                                Dr("PESDAP") = Dr("STOCK")
                            Else
                                Dr("CANDAP") = Dr("STOCK")
                            End If
                        End If
                    Next
                End If
            ElseIf Ds.Tables(0).Columns.IndexOf("STOCK") <> -1 And Ds.Tables(0).Columns.IndexOf("CANACTDAP") = -1 And Ds.Tables(0).Columns.IndexOf("PESACTDAP") = -1 Then
                Campo_Detalle = New DataColumn
                Campo_Detalle.DataType = Type.GetType("System.Double")
                Campo_Detalle.ColumnName = "CANACTDAP" : Ds.Tables(0).Columns.Add(Campo_Detalle)
                Campo_Detalle = New DataColumn
                Campo_Detalle.DataType = Type.GetType("System.Double")
                Campo_Detalle.ColumnName = "PESACTDAP" : Ds.Tables(0).Columns.Add(Campo_Detalle)
                For Each Dr In Ds.Tables(0).Rows
                    Ds2 = Sel("SELECT KOUART FROM ART WHERE CODART = '" & Replace(Dr("CODDAP").ToString(), "'", "''") & "'")
                    If Ds2.Tables(0).Rows.Count > 0 Then
                        If Ds2.Tables(0).Rows(0)("KOUART") = "K" Then
                            Dr("PESACTDAP") = Dr("STOCK")
                        Else
                            Dr("CANACTDAP") = Dr("STOCK")
                        End If
                    End If
                Next
            End If
        End If

        Lin = 0
        ' For BELROTIX the DAP cost trigger is switched off for the whole row loop and switched
        ' back on after it.
        If Empresa("BELROTIX") Then Sql("ALTER TABLE DAP DISABLE TRIGGER TR_DAP_AFT_COSTE")
        Procesando_Bucle = True
        For Each Dr In Ds.Tables(0).Rows
            ' Avisa_Error is cleared at the start of every row.
            Avisa_Error = False
            Lin = Lin + 1
            QuitarNulos(Dr) 'Nulos a '' o a cero dado EXCEL devuelve Nulo cuando hay signo igual "=" en lugar de poner el Resultado
            ' For ORTO, codes shorter than six characters are left-padded with spaces, so "123"
            ' becomes "   123".
            If Empresa("ORTO") AndAlso Len(Cadena(Dr("COD" & Ddc))) < 6 Then Dr("COD" & Ddc) = Space(6 - Len(Cadena(Dr("COD" & Ddc)))) & Cadena(Dr("COD" & Ddc))
            Art_no_Existe = False
            Ds2 = Nothing
            ' With a code column the article comes from Get_Art_Codigos, which also sets
            ' Art_no_Existe. Otherwise, for "E" documents, it comes from the customer's SRECLN
            ' reference via CLN. If neither applies, Ds2 stays Nothing while Art_no_Existe stays
            ' False, so a line is still inserted.
            If Ds.Tables(0).Columns.IndexOf("COD" & Ddc) <> -1 Then
                If Not Nada(Dr("COD" & Ddc)) Then Ds2 = Get_Art_Codigos(Art_no_Existe, CStr(Dr("COD" & Ddc)))
            ElseIf EorP = "E" AndAlso Ds.Tables(0).Columns.IndexOf("SRECLN") <> -1 Then
                Ds2 = Sel("SELECT ART.* FROM ART INNER JOIN CLN ON ARTCLN = CODART WHERE SRECLN = '" & Replace(Dr("SRECLN").ToString(), "'", "''") & "' AND CLICLN = " & CliPro)
                If Ds2.Tables(0).Rows.Count = 0 Then Art_no_Existe = True
            End If
            If Not Art_no_Existe Then
                Inserta_Linea(Gi(Ddc))
                ' The new line is only ready for input once the COD control stops being read-only,
                ' so the loop pumps window messages until then.
                Do While Texto("COD" & Ddc).ReadOnly
                    Application.DoEvents()
                Loop
                Application.DoEvents()
                ' Every sheet column whose name matches a form control is copied verbatim. The
                ' article-specific assignments that follow overwrite these values where they
                ' overlap.
                For A = 0 To Dr.Table.Columns.Count - 1
                    If Existe_Texto(Dr.Table.Columns(A).ColumnName) Then
                        Texto(Dr.Table.Columns(A).ColumnName).Text = Dr.Item(A)
                    End If
                Next
                ' Without an article, this row skips the actions, pricing, Graba_Detalle and the
                ' CLN step below.
                If Ds2 Is Nothing Then Continue For
                ' The resolved CODART replaces whatever was copied into the code control. Its
                ' actions and links then run as if typed, which can overwrite other fields, so
                ' description, quantity and the rest are set afterwards.
                Texto("COD" & Ddc).Text = Ds2.Tables(0).Rows(0)("CODART")
                Procesa_Acciones(Texto("COD" & Ddc).Acd)
                Haz_Enlazas(Texto("COD" & Ddc))
                If Dr.Table.Columns.IndexOf("DES" & Ddc) <> -1 Then Texto("DES" & Ddc).Text = Dr("DES" & Ddc) Else Texto("DES" & Ddc).Text = Ds2.Tables(0).Rows(0)("DESART")
                If Dr.Table.Columns.IndexOf("CAN" & Ddc) <> -1 Then
                    ' Dots are turned into commas before parsing, so "2.5" becomes "2,5".
                    ' CantidadDAP is also the quantity handed to Precios.
                    CantidadDAP = Valor_00(Replace(Dr("CAN" & Ddc), ".", ","))
                    Texto("CAN" & Ddc).Text = CantidadDAP 'La tecla coma del numpad da "."
                End If
                If Dr.Table.Columns.IndexOf("PES" & Ddc) <> -1 Then Texto("PES" & Ddc).Text = Dr("PES" & Ddc)
                ' In fruit-and-vegetable mode the unit type defaults to "K" and switches to "U"
                ' when UNIDADES is "BOL". CANTIDAD then goes to CAN for "U" and to PES otherwise.
                If Glo_FrutasVerduras Then
                    Texto("KOU" & Ddc).Text = "K"
                    If Dr.Table.Columns.IndexOf("UNIDADES") <> -1 AndAlso Dr("UNIDADES") = "BOL" Then Texto("KOU" & Ddc).Text = "U"
                    If Dr.Table.Columns.IndexOf("CANTIDAD") <> -1 Then
                        If Texto("KOU" & Ddc).Text = "U" Then Texto("CAN" & Ddc).Text = Dr("CANTIDAD") Else Texto("PES" & Ddc).Text = Dr("CANTIDAD")
                    End If
                End If
                Procesa_Acciones(Texto("CAN" & Ddc).Acd)
                Application.DoEvents()
                'Si el fichero de excel no trae el precio mira a ver si lo ha de recalcular
                If Dr.Table.Columns.IndexOf("PRE" & Ddc) = -1 AndAlso (Not (Ddc = "DAP" And Mid(Pantalla, 1, 5) = "M-STO") Or Valor(TextoText("PRE" & Ddc)) = 0) Then
                    'Comprobar si debe recalcular precios a pesar de que ya hubiera un precio en la línea al crearla
                    Precios(EorP, Ds2.Tables(0).Rows(0)("CODART"), CantidadDAP, Texto(Cliente & Fic_Cab).Text, Texto("FEC" & Fic_Cab).Text, Texto(CampoPv).Text, Fic_Cab, 0, Ds2.Tables(0).Rows(0)("PROART"), Ds2.Tables(0).Rows(0)("FAMART"), Ds2.Tables(0).Rows(0)("PV1ART"), Ds2.Tables(0).Rows(0)("PV2ART"), Ds2.Tables(0).Rows(0)("PV3ART"), Ds2.Tables(0).Rows(0)("PV4ART"), Ds2.Tables(0).Rows(0)("PV5ART"), Ds2.Tables(0).Rows(0)("PV6ART"), Ds2.Tables(0).Rows(0)("IVAART"), Ds2.Tables(0).Rows(0)("UNCART"), Ds2.Tables(0).Rows(0)("DT1ART"), Texto("TAR" & Cliente).Text, Texto("TTA" & Cliente).Text, Vprv, Vdt1, Vdt2, Vdt3, VpvpL, Hay_Iva, "", Cadena(Ds2.Tables(0).Rows(0)("IOFART")), Cadena(Ds2.Tables(0).Rows(0)("FOFART")), TextoText("DIE" & Fic), IdPantalla, False, 0, "", TextoText("ALM" & Ddc))
                    If Dr.Table.Columns.IndexOf("PRE" & Ddc) = -1 Then
                        Texto("PRE" & Ddc).Text = Vprv : Texto("DT1" & Ddc).Text = Vdt1 : Texto("DT2" & Ddc).Text = Vdt2 : Texto("DT3" & Ddc).Text = Vdt3
                    End If
                End If
                If Mid(Pantalla, 1, 5) = "M-STO" AndAlso Ds.Tables(0).Columns.IndexOf("LOT" & Ddc) <> -1 Then
                    If Existe_Texto("LOT" & Ddc) Then
                    End If
                End If
                ' The AOD value from the article is written only when that control exists and is
                ' visible.
                If Existe_Texto("AOD" & Ddc) AndAlso Texto("AOD" & Ddc).Visible Then
                    Texto("AOD" & Ddc).Text = Ds2.Tables(0).Rows(0)("AODART")
                End If
                ' A warehouse named on the line that does not exist yet is created before the line
                ' is saved.
                If Not Existe_Alm(TextoText("ALM" & Ddc)) Then
                    Crea_Alm(TextoText("ALM" & Ddc))
                End If
                If Dr.Table.Columns.IndexOf("CANACT" & Ddc) <> -1 Then Texto("CANACT" & Ddc).Text = Dr("CANACT" & Ddc)
                If Dr.Table.Columns.IndexOf("PESACT" & Ddc) <> -1 Then Texto("PESACT" & Ddc).Text = Dr("PESACT" & Ddc)
                ' Boxes are derived only when the sheet has neither CAJ nor UNICAJ and the line's
                ' UNICAJ is nonzero. Example: CAN 24 and UNICAJ 6 give CAJ 4. The zero test
                ' prevents a division by zero.
                If Dr.Table.Columns.IndexOf("CAJ" & Ddc) = -1 And Dr.Table.Columns.IndexOf("UNICAJ" & Ddc) = -1 AndAlso Valor(Texto("UNICAJ" & Ddc).Text) <> 0 Then Texto("CAJ" & Ddc).Text = Valor(Texto("CAN" & Ddc).Text) / Valor(Texto("UNICAJ" & Ddc).Text)
                ' Sheet prices and discounts are applied last, so they override anything Precios
                ' or the code actions set.
                If Dr.Table.Columns.IndexOf("PRE" & Ddc) <> -1 Then Texto("PRE" & Ddc).Text = Dr("PRE" & Ddc)
                If Dr.Table.Columns.IndexOf("DT1" & Ddc) <> -1 Then Texto("DT1" & Ddc).Text = Dr("DT1" & Ddc)
                If Dr.Table.Columns.IndexOf("DT2" & Ddc) <> -1 Then Texto("DT2" & Ddc).Text = Dr("DT2" & Ddc)
                If Dr.Table.Columns.IndexOf("DT3" & Ddc) <> -1 Then Texto("DT3" & Ddc).Text = Dr("DT3" & Ddc)
                If Dr.Table.Columns.IndexOf("COM" & Ddc) <> -1 Then Texto("COM" & Ddc).Text = Dr("COM" & Ddc)
                ' For BELDERIX a nonzero quantity forces "U", then a nonzero weight forces "K".
                ' When both are set, "K" wins because it is checked second.
                If Empresa("BELDERIX") Then
                    If Valor(TextoText("CAN" & Ddc)) <> 0 And TextoText("KOU" & Ddc) <> "U" Then Texto("KOU" & Ddc).Text = "U"
                    If Valor(TextoText("PES" & Ddc)) <> 0 And TextoText("KOU" & Ddc) <> "K" Then Texto("KOU" & Ddc).Text = "K"
                End If
                Titulo_Pantalla("Cargando Fila " & Lin & " de " & Ds.Tables(0).Rows.Count)
                Application.DoEvents()
                ' Each row is saved on its own. A failed save cancels just that line, and the loop
                ' carries on with the next row.
                If Not Graba_Detalle(Gi(Ddc)) Then
                    Cancela_Detalle(Gi(Ddc))
                End If
            End If

            ' Import documents keyed by code that also carry SRECLN record the
            ' reference-to-article pair for CliPro in CLN. That is the table the SRECLN lookup
            ' reads on later imports.
            If EorP = "E" AndAlso Ds.Tables(0).Columns.IndexOf("SRECLN") <> -1 AndAlso Ds.Tables(0).Columns.IndexOf("COD" & Ddc) <> -1 AndAlso Ds2 IsNot Nothing AndAlso Ds2.Tables(0).Rows.Count > 0 Then
                Linea = New_row("CLN")
                Linea("CLICLN") = CliPro : Linea("ARTCLN") = Ds2.Tables(0).Rows(0)("CODART") : Linea("SRECLN") = Cadena(Dr("SRECLN"))
                Graba("CLN", Linea, "", "", False, , "SRECLN")
            End If
        Next
        Procesando_Bucle = False
        If Empresa("BELROTIX") Then Sql("ALTER TABLE DAP ENABLE TRIGGER TR_DAP_AFT_COSTE")
        ' A last empty line is inserted after the rows, as at each row's start, before the
        ' DataSets are released and Rnormal runs.
        Inserta_Linea(Gi(Ddc))

        Ds2 = Nothing : Ds = Nothing
        Rnormal()
    End Sub

End Class
