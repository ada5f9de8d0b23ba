' Loads three kinds of Excel workbooks into the application's tables: workshop invoice sheets that
' complete existing CPC documents with DPC lines, web sales that become new CFC invoices with a
' DFC line, and an LG stock list that resets ARA stock per article, lot and warehouse. Each method
' picks a file with Buscar_Fic, reads sheets with Excel_Ds and uses the Si_Re flag that Excel_Ds
' sets. It then looks up rows with Sel, writes with Graba or Sql, and reports per-row problems
' with MsgBox before moving on. Document totals are recomputed with Actualiza_Totales_Doc only
' after all lines of a document are saved.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    Public Sub Recoge_Ipartner_Dorvarix()
        Dim i, j As Int16
        Dim ds, ds2 As DataSet
        Dim Fichero As String
        Dim rk, dkp As DataRow
        Dim RefCli As String
        Dim Si_Re, Si_Gr As Boolean

        i = 0
        ds = Nothing
        Fichero = Buscar_Fic("EXCEL", "*.XLS;*.XLSX", Glo_Path, "FICHERO EXCEL IPARTNER")
        If Existe_fic(Fichero) Then
            ' Sheets are tried by name from Sheet1 to Sheet100, and only those for which Excel_Ds
            ' sets Si_Re are processed.
            For k As Int16 = 1 To 100
                ds = Excel_Ds(Fichero, "Sheet" & k, Si_Re)
                If Si_Re Then
                    ' Every cell in rows 24 to 63 and columns 1 to 58 is read, so each processed
                    ' sheet must have at least 64 rows and 59 columns, or the indexing throws.
                    For i = 24 To 63
                        For j = 1 To 58
                            Nada(Cadena(ds.Tables(0).Rows(i).Item(j)))
                        Next
                    Next
                    ' The customer reference is taken from row 24, column 12, falling back to
                    ' column 13 when that cell is empty.
                    RefCli = Cadena(ds.Tables(0).Rows(24).Item(12))
                    If RefCli = "" Then
                        RefCli = Cadena(ds.Tables(0).Rows(24).Item(13))
                    End If

                    If RefCli = "" Then
                        MsgBox("AVISO: Hoja " & k & " Referencia vacía en factura : " & Cadena(ds.Tables(0).Rows(4).Item(49)))
                        Continue For
                    End If

                    ' Single quotes are doubled so the reference can sit inside the SQL string
                    ' literal.
                    ds2 = Sel("SELECT * FROM CPC WHERE NRECPC = '" & Replace(RefCli, "'", "''") & "'")

                    If ds2.Tables(0).Rows.Count = 0 Then
                        MsgBox("AVISO: Hoja " & k & " Aviso no encontrado Referencia " & RefCli & " factura : " & Cadena(ds.Tables(0).Rows(4).Item(49)))
                        Continue For
                    End If
                    rk = ds2.Tables(0).Rows(0)

                    ' A filled C_ENGRCPC means an invoice number was already stored, so rerunning
                    ' the same workbook skips documents loaded before.
                    If Not Nada(rk("C_ENGRCPC")) Then
                        MsgBox("AVISO: Hoja " & k & " Aviso factura ya cargada Referencia " & RefCli & vbCrLf & "Factura : " & Cadena(ds.Tables(0).Rows(4).Item(49)))
                        Continue For
                    End If

                    ' The original state is kept because ESTCPC is set to "P" while the lines and
                    ' totals are written, then restored.
                    Dim Estado As String = rk("ESTCPC")

                    rk("C_ENGRCPC") = Cadena(ds.Tables(0).Rows(4).Item(49)) 'Número factura
                    ' The fault number is appended on a new line, keeping any text already in
                    ' AVICPC.
                    rk("AVICPC") = rk("AVICPC") & vbCrLf & Cadena(ds.Tables(0).Rows(37).Item(3)) 'Guarda el número de avería
                    rk("ESTCPC") = "P"

                    Graba("CPC", rk, "", "", Si_Gr, "C_ENGRCPC,AVICPC,ESTCPC")

                    ' Line items are read from rows 40 to 58 and stop at the first row whose
                    ' description in column 10 is empty.
                    For l As Int16 = 40 To 58
                        If Nada(Cadena(ds.Tables(0).Rows(l).Item(10))) Then Exit For
                        dkp = New_row("DPC")
                        dkp("DOCDPC") = rk("DOCCPC")
                        dkp("TIPDPC") = rk("TIPCPC")
                        dkp("CDCDPC") = rk("NUMCPC")
                        ' New line numbers go up in steps of ten after the highest existing one
                        ' for this document, so 30 gives 40.
                        dkp("LINDPC") = Max_Campo("DPC", "LINDPC", "DOCDPC = '" & dkp("DOCDPC") & "' AND TIPDPC = '" & dkp("TIPDPC") & "' AND CDCDPC = " & dkp("CDCDPC")) + 10
                        dkp("CODDPC") = "-"
                        ' The description is cut to its first 65 characters.
                        dkp("DESDPC") = Mid(Cadena(ds.Tables(0).Rows(l).Item(10)), 1, 65)
                        dkp("ALMDPC") = Par("WAL")
                        ' Quantity is fixed at 1, so unit price and line total both take the
                        ' amount in column 45.
                        dkp("CANDPC") = 1
                        dkp("PREDPC") = Valor(ds.Tables(0).Rows(l).Item(45))
                        dkp("TOTDPC") = Valor(ds.Tables(0).Rows(l).Item(45))
                        QuitarNulos(dkp)
                        Graba("DPC", dkp, "A")
                    Next

                    Actualiza_Totales_Doc("E", rk("DOCCPC"), rk("TIPCPC"), rk("NUMCPC"), -1, No_Hagas_Activated, True)

                    rk("ESTCPC") = Estado 'Recupera estado

                    ' Only ESTCPC is written back here, returning the document to the state it had
                    ' before loading.
                    Graba("CPC", rk, "", "", Si_Gr, "ESTCPC")
                End If
            Next
            MsgBox("Carga de fichero " & Fichero & " finalizada.")
        End If
    End Sub


    Public Sub Recoge_VentasWeb_Dorvarix()
        Dim ds, dso As DataSet
        Dim Fichero As String
        Dim dkr, rkf, rf, dfc, rfd As DataRow
        Dim Si_Re, Si_Cn As Boolean

        Fichero = Buscar_Fic("EXCEL", "*.XLS;*.XLSX", Glo_Path, "FICHERO VENTAS WEB")
        If Existe_fic(Fichero) Then
            ds = Excel_Ds(Fichero, "Sheet1", Si_Re)
            If Si_Re Then
                For Each dkr In ds.Tables(0).Rows
                    ' Rows with no order number are skipped entirely.
                    If Not Nada(dkr("NumeroPedido"), True) Then
                        rkf = New_row("CFC")
                        rkf("DOCCFC") = "FAC"
                        rkf("TIPCFC") = "0"
                        ' Web invoices are numbered inside 9000000 to 9099999, and the first one
                        ' is 9000001 when none exist yet.
                        rkf("NUMCFC") = Sel("SELECT ISNULL(MAX(NUMCFC),9000000)+1 FROM CFC WHERE NUMCFC BETWEEN 9000000 AND 9099999").Tables(0).Rows(0).Item(0)
                        rkf("NRECFC") = dkr("ReferenciaCyC")
                        rkf("SRECFC") = dkr("NumeroPedido")

                        ' An invoice already carrying this order number in SRECFC causes the row
                        ' to be skipped with a warning. No invoice is written in that case.
                        dso = Sel("SELECT * FROM CFC WHERE SRECFC = '" & Replace(rkf("SRECFC") & "", "'", "''") & "'")
                        If dso.Tables(0).Rows.Count > 0 Then
                            MsgBox("AVISO: Pedido " & dkr("NumeroPedido") & " ya existe en factura " & dso.Tables(0).Rows(0).Item("NUMCFC"))
                            Continue For
                        End If

                        rkf("SIISNCFC") = "N"
                        rkf("FECCFC") = mk_fec(dkr("Fecha"))
                        rkf("IVACFC") = "I"
                        rkf("REQCFC") = "N"
                        rkf("TXTCFC") = dkr("Tienda")

                        ' The customer is matched by DNI against CIFCLI. When none is found, a new
                        ' one is created with a code from Contador_Acu and an account built as
                        ' "43." plus that code.
                        dso = Sel("SELECT * FROM CLI WHERE CIFCLI = '" & Replace(dkr("DNI") & "", "'", "''") & "'")
                        If dso.Tables(0).Rows.Count = 0 Then
                            rf = New_row("CLI")
                            rf = Valores_Defecto_Fic(rf)
                            rf("CODCLI") = Contador_Acu(Si_Cn, "", "G", 50)
                            rf("CUECLI") = Puntet("43." & rf("CODCLI"))
                            rf("NOMCLI") = dkr("Cliente")
                            rf("CIFCLI") = dkr("DNI")
                            rf("EMACLI") = dkr("Email")
                            rf("TELCLI") = dkr("Teléfono")
                            rf("DIRCLI") = dkr("Direccion")
                            rf("CPOCLI") = dkr("CodigoPostal")
                            rf("POBCLI") = dkr("Ciudad")
                            rf("FCFCCLI") = "CFC_020"
                            Crea_Cli(rf)
                        Else
                            rf = dso.Tables(0).Rows(0)
                        End If

                        rkf("CLICFC") = rf("CODCLI")
                        rkf("FPACFC") = 1
                        rkf("AGECFC") = 1
                        rkf("DIECFC") = 1
                        rkf("ESTCFC") = "P"
                        rkf("HORCFC") = Hora()
                        rkf("EMPCFC") = Glo_Usu
                        QuitarNulos(rkf)
                        Graba("CFC", rkf, "")

                        dfc = New_row("DFC")
                        dfc("DOCDFC") = rkf("DOCCFC")
                        dfc("TIPDFC") = rkf("TIPCFC")
                        dfc("CDCDFC") = rkf("NUMCFC")
                        ' Line numbering follows the same step of ten used for DPC lines.
                        dfc("LINDFC") = Max_Campo("DFC", "LINDFC", "DOCDFC = '" & dfc("DOCDFC") & "' AND TIPDFC = '" & dfc("TIPDFC") & "' AND CDCDFC = " & dfc("CDCDFC")) + 10
                        dfc("CODDFC") = dkr("ReferenciaLG")
                        ' Missing articles are created on the fly with family 3 and brand LG
                        ' before the line refers to them.
                        If Not Existe_Art(dfc("CODDFC")) Then
                            rfd = New_row("ART")
                            rfd = Valores_Defecto_Fic(rfd)
                            rfd("CODART") = dfc("CODDFC")
                            rfd("DESART") = dkr("DescripcionServicio")
                            rfd("FAMART") = 3
                            rfd("MARART") = "LG"
                            rfd("GLOART") = "N"
                            QuitarNulos(rfd)
                            Graba("ART", rfd, "A")
                        End If

                        dfc("DESDFC") = dkr("DescripcionServicio")
                        dfc("ALMDFC") = Par("WAL")
                        dfc("CANDFC") = dkr("Cantidad")
                        ' The price is the amount including VAT, and Total_Linea derives the line
                        ' total from the row's fields.
                        dfc("PREDFC") = dkr("ImporteConIVA")
                        dfc("TOTDFC") = Total_Linea(dfc, "DFC", 2)
                        QuitarNulos(dfc)
                        Graba("DFC", dfc, "A")

                        Actualiza_Totales_Doc("E", rkf("DOCCFC"), rkf("TIPCFC"), rkf("NUMCFC"), -1, No_Hagas_Activated, True)
                    End If
                Next
            End If
            MsgBox("Carga de fichero " & Fichero & " finalizada.")
        End If
    End Sub

    Public Sub Dorvarix_Regulariza_Almacen()
        Dim ds, dsf, dskc As DataSet
        Dim Fichero As String
        Dim Si_Re As Boolean
        Dim Cad_Sql As String

        Dim rk As DataRow
        Dim Uni_Alm As Double

        Dim Cara As String
        Cara = " "
        Dim Ve As String
        ' The file version selects the character in the part-number header: 1 gives "Cód
        ' Repuesto", 2 gives "Cód.Repuesto", 3 gives "Cód#Repuesto", and any other answer keeps
        ' the space.
        Ve = InputBox("Indique version fichero (1,2,3) ", "Versión fichero", "1")
        If Ve = "1" Then Cara = " "
        If Ve = "2" Then Cara = "."
        If Ve = "3" Then Cara = "#"

        ds = Nothing

        Fichero = Buscar_Fic("EXCEL", "*.XLS;*.XLSX", Glo_Path, "FICHERO EXCEL STOCK LG")
        If Existe_fic(Fichero) Then
            ds = Excel_Ds(Fichero, "Aplicar a la lista1", Si_Re)

            ' Only a missing DataSet stops the load here. Si_Re is not checked.
            If ds IsNot Nothing Then
                For Each rk In ds.Tables(0).Rows

                    ' The spare-part code from the sheet is matched against CO1ART to find the
                    ' internal CODART.
                    dsf = Sel("SELECT CODART FROM ART WHERE CO1ART = '" & Replace(rk("Cód" & Cara & "Repuesto") & "", "'", "''") & "'")
                    If dsf.Tables(0).Rows.Count = 0 Then
                        MsgBox("AVISO: Repuesto " & rk("Cód" & Cara & "Repuesto") & " no existe")
                        Continue For
                    End If

                    Uni_Alm = 0
                    ' Stock is tracked per article, lot and warehouse, with the invoice number
                    ' used as the lot and warehouse fixed at 2.
                    dskc = Sel("SELECT ENTARA-SALARA AS EXIS,PSCARA FROM ARA WHERE ARTARA = '" & dsf.Tables(0).Rows(0).Item("CODART") & "' AND LOTARA = '" & Replace(rk("Nº Factura") & "", "'", "''") & "' AND ALMARA = 2")
                    ' With no ARA row the starting quantity stays 0, and the row is created so
                    ' Regulariza_Stock has a record to act on.
                    If dskc.Tables(0).Rows.Count = 0 Then
                        If Not Existe_Ara(dsf.Tables(0).Rows(0).Item("CODART"), 2, rk("Nº Factura")) Then
                            Crea_Ara(dsf.Tables(0).Rows(0).Item("CODART"), 2, rk("Nº Factura"))
                        End If
                    Else
                        Uni_Alm = dskc.Tables(0).Rows(0).Item("PSCARA")
                    End If

                    ' The available quantity is added to PSCARA, so 5 on file plus 3 in the sheet
                    ' regularizes to 8.
                    Uni_Alm = Uni_Alm + rk("Cantid Disponible")

                    Regulariza_Stock(dsf.Tables(0).Rows(0).Item("CODART"), 2, rk("Nº Factura"), "EXCEL LG", Uni_Alm)

                    ' DENARA is stamped with Glo_Hoy for the same article, lot and warehouse just
                    ' regularized.
                    Cad_Sql = "UPDATE ARA SET DENARA = '" & Glo_Hoy & "'" & " WHERE ARTARA = '" & dsf.Tables(0).Rows(0).Item("CODART") & "' AND LOTARA = '" & Replace(rk("Nº Factura") & "", "'", "''") & "' AND ALMARA = 2"
                    Sql(Cad_Sql)
                Next
                MsgBox("Carga de fichero " & Fichero & " finalizada.")
                ' The spreadsheet is deleted after all rows are processed, including rows that
                ' were skipped with a warning.
                Kill(Fichero)
            End If
        End If
    End Sub
End Class
