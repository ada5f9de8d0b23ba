' Moves a pizzeria's sales into the document tables CAC (headers) and DAC (lines), adjusts those
' documents, and simulates them in a test database. Recoge_Pizza loads articles, then one CAC
' header per payment method, then the DAC lines. Pizzeria_Prorratea lowers DAC quantities document
' by document until the pizzeria's CAC total for a date range falls below a target.
' Tickets_Pruebas copies a date range of CAC/DAC into a test database, scales some lines and
' recomputes their totals there. Es_Del_Fichero and Es_De_Este_Fichero decide from its suffix
' whether a field name belongs to a table.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Runtime.InteropServices

Partial Public Class FR_MANT
    Inherits Form

    Private Sub Finaliza_Cortc(Ser As String, Num As String)
        ' Reads the DORTM rows for one series and number; quotes in the series are doubled, and
        ' Val turns a non-numeric number into 0.
        Dim Q As DataSet = Datos.Sel("SELECT * FROM DORTM WHERE SERDORTM = '" & Replace(Ser, "'", "''") & "' AND NUMDORTM = " & Val(Num))
        For Each row As DataRow In Q.Tables(0).Rows

        Next
    End Sub
    Private Sub Recoge_Pizza(Fichero As String, Pizzeria As Integer, Pass As String)
        ' Articles are loaded first, before the headers and lines that refer to them.
        Procesa_Traspaso("", "", Fichero, "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & Glo_SqlPass, "ARTICULOS", "ART", "A", "CODIGO,DESCRIPCION,PRECIO", "CODART,DESART,PV1ART", "", Pass)

        ' Serie_AC is the document code shared by all headers and lines of this pizzeria: pizzeria
        ' 3 gives "A03", and 12 gives "A12".
        Dim Serie_AC As String = "A" & Format(Pizzeria, "00")

        ' Each payment method gets its own FPACAC value and client code. For pizzeria 3 these are
        ' 31 to 34, paired with clients 9991 to 9994. Tickets_Pruebas later selects these tickets
        ' through CLICAC > 9900.
        Dim Num_Ser As Integer = (Pizzeria * 10) + 1
        ' The 17 expressions map by position onto the 17 CAC columns. The paid amount fills both
        ' TOTCAC and BRUCAC, and the filter skips invoices where this method took nothing.
        Procesa_Traspaso("", "COBRADO_METALICO_1 > 0", Fichero, "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & Glo_SqlPass, "FACTURAS", "CAC", "A", "'" & Serie_AC & "',0,NUMERO_FACTURA,'P',FECHA_FACTURA," & Num_Ser & ",9991,01,COBRADO_METALICO_1,COBRADO_METALICO_1," & Pizzeria & ",MESA,DEPARTAMENTO,COMENSALES,'S','N',7", "DOCCAC,TIPCAC,NUMCAC,ESTCAC,FECCAC,FPACAC,CLICAC,DIECAC,TOTCAC,BRUCAC,AGECAC,NRECAC,SRECAC,NBUCAC,IVACAC,REQCAC,IV1CAC", "", Pass)

        ' An invoice paid by several methods yields one header per method. All of them share the
        ' same NUMCAC and DOCCAC.
        Num_Ser = (Pizzeria * 10) + 2
        Procesa_Traspaso("", "COBRADO_TARJETA_1 > 0", Fichero, "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & Glo_SqlPass, "FACTURAS", "CAC", "A", "'" & Serie_AC & "',0,NUMERO_FACTURA,'P',FECHA_FACTURA," & Num_Ser & ",9992,01,COBRADO_TARJETA_1,COBRADO_TARJETA_1," & Pizzeria & ",MESA,DEPARTAMENTO,COMENSALES,'S','N',7", "DOCCAC,TIPCAC,NUMCAC,ESTCAC,FECCAC,FPACAC,CLICAC,DIECAC,TOTCAC,BRUCAC,AGECAC,NRECAC,SRECAC,NBUCAC,IVACAC,REQCAC,IV1CAC", "", Pass)

        Num_Ser = (Pizzeria * 10) + 3
        Procesa_Traspaso("", "COBRADO_TARJETA_2 > 0", Fichero, "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & Glo_SqlPass, "FACTURAS", "CAC", "A", "'" & Serie_AC & "',0,NUMERO_FACTURA,'P',FECHA_FACTURA," & Num_Ser & ",9993,01,COBRADO_TARJETA_2,COBRADO_TARJETA_2," & Pizzeria & ",MESA,DEPARTAMENTO,COMENSALES,'S','N',7", "DOCCAC,TIPCAC,NUMCAC,ESTCAC,FECCAC,FPACAC,CLICAC,DIECAC,TOTCAC,BRUCAC,AGECAC,NRECAC,SRECAC,NBUCAC,IVACAC,REQCAC,IV1CAC", "", Pass)

        Num_Ser = (Pizzeria * 10) + 4
        Procesa_Traspaso("", "COBRADO_TARJETA_3 > 0", Fichero, "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & Glo_SqlPass, "FACTURAS", "CAC", "A", "'" & Serie_AC & "',0,NUMERO_FACTURA,'P',FECHA_FACTURA," & Num_Ser & ",9994,01,COBRADO_TARJETA_3,COBRADO_TARJETA_3," & Pizzeria & ",MESA,DEPARTAMENTO,COMENSALES,'S','N',7", "DOCCAC,TIPCAC,NUMCAC,ESTCAC,FECCAC,FPACAC,CLICAC,DIECAC,TOTCAC,BRUCAC,AGECAC,NRECAC,SRECAC,NBUCAC,IVACAC,REQCAC,IV1CAC", "", Pass)

        ' The lines map 10 expressions onto 10 DAC columns, and ALMDAC takes the pizzeria number.
        ' The unit price is PRECIO_LINEA/UNIDADES, and this call passes the UNIDADES>0 condition.
        ' Lines are keyed to their header by NUMERO_FACTURA into CDCDAC.
        Procesa_Traspaso("", "UNIDADES>0", Fichero, "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & Glo_SqlPass, "HISTORICO_LINEAS_2", "DAC", "A", "'" & Serie_AC & "',0,NUMERO_FACTURA,ORDEN_CODIGO,ARTICULO_CODIGO,TEXTO_ARTICULO,UNIDADES,PRECIO_LINEA/UNIDADES,PRECIO_LINEA," & Pizzeria & "", "DOCDAC,TIPDAC,CDCDAC,LINDAC,CODDAC,DESDAC,CANDAC,PREDAC,TOTDAC,ALMDAC", "(FUN-COMPROBAR-=)", Pass)


    End Sub
    ''' <summary>
    ''' Only TotalR (the target) and TotalM (a second running total shown on screen) are read; a
    ''' zero target stops at once. Each document is reduced by one unit per eligible line per pass,
    ''' and the running sum is updated by the change.
    ''' </summary>
    Private Sub Pizzeria_Prorratea(FecIni As String, FecFin As String, Pizzeria As String, TotalM As String, TotalV As String, TotalNo As String, TotalR As String)
        Dim BImpor As Double, CImpor As Double
        Dim Q As DataSet = Nothing
        Dim Qp As DataSet = Nothing
        Dim QC, Li, Qc2 As DataSet
        Dim L, CL, CQ As DataRow
        Dim O, NO As Boolean
        Dim Sin_Datos As Boolean
        Dim Lp As Integer
        Dim H As Integer
        Dim TotDoc As Double
        Dim PTotal As Double
        Dim Total As Double
        Dim UC As Double

        '.........................................................................................
        ' Prorratea los importes en informes de valorados para ajustar a los totales reales 
        ' adistribuyendo entre todos las lineas de todos los documentos
        ' Lo usa MANT en opciones masivas y VENTAS para un PREVENTA con albaranes previos que no desee que se prorratee
        '.........................................................................................

        CImpor = Valor(TotalR)
        PTotal = Valor(TotalM)
        If CImpor = 0 Then
            MsgBox("Debe introducir un total para poder empezar")
            Exit Sub
        End If
        ' QC lists the articles of this pizzeria that are excluded from the reduction (PROPIAGA =
        ' 'N').
        QC = Datos.Sel("SELECT * FROM PIAGA WHERE AGEPIAGA = " & Val(Pizzeria) & " AND PROPIAGA = 'N'")

        '11-11-2011 No debemos tener los personales en cuenta. Puede ocurrir que el prorrateo total expulse al peronal y recargue la comida
        '          a bastante más
        Pizzeria_Imp_No_Prorra(FecIni, FecFin, Pizzeria, Total, Q)
        ' BImpor starts as the current CAC total for the pizzeria in the date range, and is
        ' compared with the target after each document.
        Qp = Datos.Sel("SELECT ISNULL(SUM(TOTCAC),0) FROM CAC WHERE AGECAC = " & Val(Pizzeria) & Construct(FecIni & ":" & FecFin, "FECCAC", "F", False))
        BImpor = Qp.Tables(0).Rows(0).Item(0)
        H = 0
        ' At most five passes over the documents: the loop stops when the running total drops
        ' below the target or H reaches 5.
        Do
            H = H + 1
            For Each CL In Q.Tables(0).Rows
                CQ = CL
                TotDoc = CL.Item("TOTCAC")
                Li = Datos.Get_Det_All(Sin_Datos, "A" & Format(Val(Pizzeria), "00"), "0", CL.Item("NUMCAC"))
                Lp = -1
                ' A document seen for the first time is marked PRORRATEADO. Only then are the
                ' original quantities copied to REEDAC, so later passes keep the first-seen
                ' quantity.
                If Cadena(CL.Item("TXTCAC")) <> "PRORRATEADO" Then
                    O = True
                    CL.Item("TXTCAC") = "PRORRATEADO"
                Else
                    O = False
                End If
                For Each L In Li.Tables(0).Rows
                    ' A line whose CODDAC appears in QC is left untouched. Lp remembers the LINDAC
                    ' of the first line that is not excluded.
                    If UBound(QC.Tables(0).Select("ARTPIAGA = '" & Replace(Cadena(L.Item("CODDAC")), "'", "''") & "'")) = -1 Then
                        If Lp = -1 Then Lp = L.Item("LINDAC")
                        If O Then L.Item("REEDAC") = L.Item("CANDAC")
                        If L.Item("CANDAC") > 0 Then
                            L.Item("CANDAC") = L.Item("CANDAC") - 1
                            L.Item("TOTDAC") = L.Item("CANDAC") * L.Item("PREDAC")
                            Datos.Graba("DAC", L, "S")
                        End If
                    End If
                Next
                Datos.Graba("CAC", CL, "S")
                '.............................
                NO = False
                ' When removing units left the document total at zero, one unit is added back to
                ' line Lp and the totals are recomputed. The NO flag allows this at most twice, so
                ' a document is not emptied.
                Do
                    Call Actualiza_Totales_Doc("E", CL.Item("DOCCAC"), CL.Item("TIPCAC"), CL.Item("NUMCAC"), -1, No_Hagas_Activated, True)
                    Qc2 = Datos.Get_Cab(Sin_Datos, CL.Item("DOCCAC"), CL.Item("TIPCAC"), CL.Item("NUMCAC"))
                    If Sin_Datos Then Exit Do
                    CL = Qc2.Tables(0).Rows(0)
                    If CL.Item("TOTCAC") <> 0 Then Exit Do
                    Datos.Sql("UPDATE DAC SET CANDAC = CANDAC + 1, TOTDAC = (CANDAC+1)*PREDAC " & _
                              "WHERE DOCDAC = '" & Replace(Cadena(CL.Item("DOCCAC")), "'", "''") & "' AND TIPDAC = '" & Replace(Cadena(CL.Item("TIPCAC")), "'", "''") & "' AND CDCDAC = " & Val(Cadena(CL.Item("NUMCAC"))) & " AND " & _
                              "LINDAC = " & Lp)
                    If NO Then Exit Do
                    NO = True
                Loop
                UC = CL.Item("TOTCAC")
                ' CQ still points at the row from Q, so the new total is written back into the
                ' list used by later passes.
                CQ.Item("TOTCAC") = UC
                '.........
                BImpor = BImpor - TotDoc + UC
                PTotal = PTotal - TotDoc + UC
                If BImpor < CImpor Then Exit Do
                Texto("TOTAL").Text = Valor_00(BImpor)
                Edita_Texto(Texto("TOTAL"))
                Texto("TOTALM").Text = Valor_00(PTotal)
                Edita_Texto(Texto("TOTALM"))
                Application.DoEvents()
                Rarena()
                '.....................................................................................................
            Next
        Loop While BImpor > CImpor And H < 5
        Texto("TOTAL").Text = Valor_00(BImpor)
        Edita_Texto(Texto("TOTAL"))
        Texto("TOTALM").Text = Valor_00(PTotal)
        Edita_Texto(Texto("TOTALM"))
        Application.DoEvents()
        Rnormal()
        MsgBox("Proceso finalizado")
    End Sub

    ''' <summary>
    ''' Builds a scaled copy of a date range of tickets in the test database Base_A, leaving the
    ''' live CAC/DAC untouched.
    ''' </summary>
    Public Sub Tickets_Pruebas()
        Dim Fd As String
        Dim Fh As String
        Dim QPru As DataSet, QPruDac As DataSet
        Dim Tickets As Double, Mostrar As Double, Media As Double, Factor As Double
        Dim Row As DataRow, RowL As DataRow, R As DataRow, RL As DataRow
        Dim Cnn_Nor As String, Cnn_Sim As String
        Dim Base_A As String = "PRUEBAS"
        ' PRUEBAS5 is used only when both Sql2005() and Glo_Desarrollo are true.
        If Sql2005() And Glo_Desarrollo Then Base_A = "PRUEBAS5"
        Cnn_Nor = Cnn
        Cnn_Sim = Datos.Genera_Cnn("SQLSERVER|" & Glo_Dns & "|" & Base_A & "|sa|" & Glo_SqlPass)
        Fd = InputBox("Fecha inicial", "Fecha inicial", "01-01-1900")
        ' Quotes are doubled because the dates are pasted straight into the SQL text below.
        Fd = Replace(mk_fec(Fd), "'", "''")
        Fh = InputBox("Fecha final", "Fecha final", "01-01-1900")
        Fh = Replace(mk_fec(Fh), "'", "''")
        If MsgBoxResult.Yes <> MsgBox("¿Desea realizar simulación económica de los tickets del período " & Fd & " a " & Fh & "?", MsgBoxStyle.YesNo) Then
            Exit Sub
        End If
        QPru = Datos.Sel("SELECT ISNULL(SUM(TOTCAC),0) FROM CAC WHERE FECCAC >= '" & Fd & "' AND FECCAC <= '" & Fh & "'")
        Tickets = QPru.Tables(0).Rows(0).Item(0)
        ' Mostrar is the desired sales figure for the period; zero or a non-numeric entry cancels.
        Mostrar = Valor(InputBox("Teclee importe simulación ventas para la cifra " & Int(Tickets), "Importe simulación", 0))
        If Mostrar = 0 Then Exit Sub
        Media = Valor(InputBox("Teclee importe medio del ticket", "Importe medio", ""))
        If Media = 0 Then Exit Sub
        ' Only K lines of tickets from clients above 9900 whose total exceeds Media are eligible,
        ' and this sum is their base.
        QPru = Datos.Sel("SELECT ISNULL(SUM(TOTDAC),0) FROM VI_CAC_DAC WHERE FECCAC >= '" & Fd & "' AND FECCAC <= '" & Fh & "' AND KOUDAC = 'K' AND CLICAC > 9900 AND TOTCAC > " & Valor_Str(Media))
        Factor = (Tickets - Mostrar) / QPru.Tables(0).Rows(0).Item(0)
        If MsgBoxResult.Yes <> MsgBox("¿Confirmar proceso con importes :" & Int(Tickets) & " - " & Int(Mostrar) & " - " & Media & ". Período " & Fd & " a " & Fh & "  " & Int(Factor * 100) & "% ?", MsgBoxStyle.YesNo) Then
            Exit Sub
        End If
        '................................................................
        '. Pasamos el plan a las cifras deseadas
        '...............................................................
        Datos.Sql("INSERT INTO " & Base_A & "..CLI (X.CODCLI, X.NOMCLI) SELECT X.CODCLI, X.NOMCLI FROM CLI X LEFT OUTER JOIN " & Base_A & "..CLI Y ON X.CODCLI = Y.CODCLI WHERE Y.CODCLI IS NULL")
        Datos.Sql("INSERT INTO " & Base_A & "..FAM (X.CODFAM, X.NOMFAM) SELECT X.CODFAM, X.NOMFAM FROM FAM X LEFT OUTER JOIN " & Base_A & "..FAM Y ON X.CODFAM = Y.CODFAM WHERE Y.CODFAM IS NULL")
        Datos.Sql("INSERT INTO " & Base_A & "..ART (X.CODART, X.DESART, X.KOUART, X.FAMART) SELECT X.CODART, X.DESART, X.KOUART, X.FAMART FROM ART X LEFT OUTER JOIN " & Base_A & "..ART Y ON X.CODART = Y.CODART WHERE Y.CODART IS NULL")
        Datos.Sql("UPDATE " & Base_A & "..ART SET IVAART = X.IVAART FROM ART X INNER JOIN " & Base_A & "..ART Y ON X.CODART = Y.CODART")
        Datos.Sql("UPDATE " & Base_A & "..PAR SET VALPAR = X.VALPAR FROM PAR X INNER JOIN " & Base_A & "..PAR Y ON X.CODPAR = Y.CODPAR AND X.USUPAR = Y.USUPAR")
        '......................................................................
        '...........................................
        Datos.Sql("ALTER TABLE CAC DISABLE TRIGGER TR_CAC_DEL", Cnn_Sim)
        Datos.Sql("ALTER TABLE DAC DISABLE TRIGGER TR_DAC_DEL", Cnn_Sim)
        Datos.Sql("ALTER TABLE DAC DISABLE TRIGGER TR_DAC_INS", Cnn_Sim)
        Datos.Sql("ALTER TABLE DAC DISABLE TRIGGER TR_DAC_INS", Cnn_Sim)
        '.....................................
        Datos.Sql("DELETE D FROM DAC D INNER JOIN CAC ON DOCDAC = DOCCAC AND TIPDAC = TIPCAC AND CDCDAC = NUMCAC " & _
                  "WHERE FECCAC >= '" & Fd & "' AND FECCAC <= '" & Fh & "'", Cnn_Sim)
        Datos.Sql("DELETE D FROM CAC D " & _
                  "WHERE FECCAC >= '" & Fd & "' AND FECCAC <= '" & Fh & "'", Cnn_Sim)

        ' This read still uses the normal connection, so the rows copied are the live ones.
        QPru = Datos.Sel("SELECT * FROM CAC WHERE FECCAC >= '" & Fd & "' AND FECCAC <= '" & Fh & "'")
        For Each Row In QPru.Tables(0).Rows
            Titulo_Pantalla("###Calculando " & Row.Item("FECCAC") & "###")
            Application.DoEvents()
            Rarena()
            R = Datos.Copy_Row(Row, "CAC", "CAC")
            Datos.Graba("CAC", R, "A", Cnn_Sim)
            QPruDac = Datos.Sel("SELECT * FROM DAC WHERE DOCDAC = '" & Replace(Cadena(Row.Item("DOCCAC")), "'", "''") & "' AND TIPDAC = '" & Replace(Cadena(Row.Item("TIPCAC")), "'", "''") & "' AND CDCDAC = " & Val(Cadena(Row.Item("NUMCAC"))))
            For Each RowL In QPruDac.Tables(0).Rows
                RL = Datos.Copy_Row(RowL, "DAC", "DAC")
                ' Eligible lines get PESDAC multiplied by 1 - Factor and TOTDAC recomputed. With
                ' Factor 0.5, a PESDAC of 2 becomes 1 before rounding.
                If Row.Item("CLICAC") > 9900 And Row.Item("TOTCAC") > Media And RowL.Item("KOUDAC") = "K" Then
                    RL.Item("PESDAC") = F_Redon(RL.Item("PESDAC") * (1 - Factor))
                    RL.Item("TOTDAC") = Total_Linea(RL, "DAC")
                End If
                Datos.Graba("DAC", RL, "A", Cnn_Sim)
            Next
        Next
        '...................................
        Datos.Conecta(Cnn_Sim)
        ' 29-05-2019 cargamos totales con plan
        QPru = Datos.Sel("SELECT * FROM CAC WHERE FECCAC >= '" & Fd & "' AND FECCAC <= '" & Fh & "'")
        For Each Row In QPru.Tables(0).Rows
            Actualiza_Totales_Doc("E", Row.Item("DOCCAC"), Row.Item("TIPCAC"), Row.Item("NUMCAC"), , True)
        Next
        Datos.Conecta(Cnn_Nor)
        MsgBox("Proceso finalizado")
        End
    End Sub
    ''' <summary>
    ''' Compares Texto with the shared Fic, whose length is Lfic. Example: with Fic "CLI", "CODCLI"
    ''' matches but "WCLI" does not.
    ''' </summary>
    Private Function Es_Del_Fichero(Texto As String, Lista As String) As Boolean
        Dim Traspaso As Boolean
        '............................................
        '. Comprueba si es un TEXTO de este fichero
        '............................................
        If Lfic > 0 And Len(Texto) > Lfic Then
            Traspaso = False
            If Mid(Texto, Len(Texto) - Lfic + 1, Lfic) = Fic Then Traspaso = True

            ' A non-empty Lista clears the suffix match, but the PRE/INM/HINM test below can still
            ' set it.
            If Lista <> "" Then Traspaso = False

            If Fic = "PRE" Or Fic = "INM" Or Fic = "HINM" Then
                ' For these tables the name part starts at position 4, so "CODINMVAL" matches
                ' "INM". Any name containing "INMM" is refused.
                If Mid(Texto, 4, Lfic) = Fic And InStr(Texto, "INMM") = 0 Then Traspaso = True
            End If

            If Texto = "WCLI" Then Traspaso = False
        End If
        ' For BORI01 a name matches when it is a column of a new BORI01 row, regardless of the
        ' length test.
        If Fic = "BORI01" Then
            If Datos.New_row(Fic).Table.Columns.IndexOf(Texto) <> -1 Then
                Traspaso = True
            End If
        End If

        Return Traspaso
    End Function
    ''' <summary>
    ''' Suffix test on the given Fichero without the Lista, INMM, WCLI or BORI01 rules; an empty
    ''' Fichero or a name not longer than it gives False.
    ''' </summary>
    Private Function Es_De_Este_Fichero(Texto As String, Fichero As String) As Boolean
        Dim Traspaso As Boolean
        Dim Lraso As Int16
        Lraso = Len(Fichero)
        '............................................
        '. Comprueba si es un TEXTO de este fichero
        '............................................

        If Len(Texto) > Lraso And Fichero <> "" Then
            Traspaso = False
            If Mid(Texto, Len(Texto) - Lraso + 1, Lraso) = Fichero Then Traspaso = True

            If Fichero = "PRE" Or Fichero = "INM" Or Fichero = "HINM" Then
                If Mid(Texto, 4, Lraso) = Fichero Then Traspaso = True
            End If
        End If
        Return Traspaso
    End Function
End Class
