Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal: O'Neil becomes
    ''' O''Neil. Convert.ToString turns Nothing into an empty string.
    ''' </summary>
    Private Shared Function Literal_Sql_Acum(Texto As Object) As String
        Return Convert.ToString(Texto).Replace("'", "''")
    End Function
    Private Sub Cambia_Tipo_Albaran_Cliente_10(Fecha As String, Doc As String, Tip As String, Num As String)

        Dim Trp_Tablas As DataSet
        Dim Trp_Tablas_1 As DataSet

        Dim Trp_Reg_Ori As DataRow
        Dim Trp_Reg_Des As DataRow
        Dim tr_cam As Integer
        Dim Total As Integer = 0
        Dim Where As String = ""
        ' The date condition is added on its own, while Doc, Tip and Num are added together as
        ' soon as any one of them has a value.
        If Nada(Fecha) = False Then Where = Where + Construct(Fecha, "FECCAC", "F")
        If Nada(Doc) = False Or Nada(Tip) = False Or Nada(Num) = False Then
            Where = Where + Construct(Doc, "DOCCAC", "A") + Construct(Tip, "TIPCAC", "A") + Construct(Num, "NUMCAC", "N")
        End If

        ' With an empty Where, every pending type '1' header is converted.
        Trp_Tablas = Datos.Sel("SELECT * FROM CAC WHERE ESTCAC = 'P' AND TIPCAC = '1' " + Where)

        For Each Trp_Reg_Ori In Trp_Tablas.Tables(0).Rows

            Total = Total + 1

            Trp_Reg_Des = Datos.New_row("CAC")
            ' Values are copied by column position, so the row from New_row must have the same
            ' column order as the selected row.
            For tr_cam = 0 To Trp_Reg_Des.Table.Columns.Count - 1
                Trp_Reg_Des(tr_cam) = Trp_Reg_Ori(tr_cam)
            Next

            Trp_Reg_Des("TIPCAC") = "0"
            Dim Defecto As Boolean
            ' Counter 2 supplies the new header number. NUMCAC is the only key field changed, so
            ' DOCCAC stays the same.
            Trp_Reg_Des("NUMCAC") = Contador_Acu(Defecto, "", "G", 2)
            Trp_Tablas_1 = Datos.Get_Cli(Defecto, Trp_Reg_Ori("CLICAC"), "*")

            ' Rows(0) assumes Get_Cli returned the client. If it returns no rows, this line throws
            ' and the header is left half converted.
            Trp_Reg_Des("IVACAC") = Trp_Tablas_1.Tables(0).Rows(0)("IVACLI")
            Trp_Reg_Des("REQCAC") = Trp_Tablas_1.Tables(0).Rows(0)("REQCLI")

            Datos.Graba("CAC", Trp_Reg_Des, "A")

            ' Detail lines are not copied. Their CDCDAC link is repointed to the new number, so
            ' they move to the new header.
            Datos.Sql("UPDATE DAC SET TIPDAC = '0', CDCDAC = " & Trp_Reg_Des("NUMCAC") & " WHERE DOCDAC = '" & Literal_Sql_Acum(Trp_Reg_Ori("DOCCAC")) & "' AND TIPDAC = '" & Literal_Sql_Acum(Trp_Reg_Ori("TIPCAC")) & "' AND CDCDAC = " & Trp_Reg_Ori("NUMCAC"), , False, True)

            ' Both headers are recalculated: the origin now has no lines, and the new header has
            ' all of them.
            Actualiza_Totales_Doc("E", Trp_Reg_Ori("DOCCAC"), Trp_Reg_Ori("TIPCAC"), Trp_Reg_Ori("NUMCAC"), -1, No_Hagas_Activated, True)
            Actualiza_Totales_Doc("E", Trp_Reg_Des("DOCCAC"), Trp_Reg_Des("TIPCAC"), Trp_Reg_Des("NUMCAC"), -1, No_Hagas_Activated, True)

            ' Marking the origin 'X' last keeps it out of the 'P' selection on a later run. NRECAC
            ' keeps the number it was converted to.
            Datos.Sql("UPDATE CAC SET TXTCAC = 'PASADO', NRECAC = '" & Literal_Sql_Acum(Trp_Reg_Des("NUMCAC")) & "', ESTCAC = 'X' WHERE DOCCAC = '" & Literal_Sql_Acum(Trp_Reg_Ori("DOCCAC")) & "' AND TIPCAC = '" & Literal_Sql_Acum(Trp_Reg_Ori("TIPCAC")) & "' AND NUMCAC = " & Trp_Reg_Ori("NUMCAC"), , False, True)
        Next

        ' The count message is suppressed while running as a task.
        If Not Ejecutando_Tarea Then MsgBox("Se ha convertido " & Total & " albaranes")

    End Sub
    ''' <summary>
    ''' Follows the same steps as the CAC conversion, over CPC and DPC, and takes its number from
    ''' counter 1.
    ''' </summary>
    Private Sub Cambia_Tipo_Pedido_Cliente_10(Fecha As String, Doc As String, Tip As String, Num As String)

        Dim Trp_Tablas As DataSet
        Dim Trp_Tablas_1 As DataSet

        Dim Trp_Reg_Ori As DataRow
        Dim Trp_Reg_Des As DataRow
        Dim tr_cam As Integer
        Dim Total As Integer = 0
        Dim Where As String = ""
        If Nada(Fecha) = False Then Where = Where + Construct(Fecha, "FECCPC", "F")
        If Nada(Doc) = False Or Nada(Tip) = False Or Nada(Num) = False Then
            Where = Where + Construct(Doc, "DOCCPC", "A") + Construct(Tip, "TIPCPC", "A") + Construct(Num, "NUMCPC", "N")
        End If

        Trp_Tablas = Datos.Sel("SELECT * FROM CPC WHERE ESTCPC = 'P' AND TIPCPC = '1' " + Where)

        For Each Trp_Reg_Ori In Trp_Tablas.Tables(0).Rows

            Total = Total + 1

            Trp_Reg_Des = Datos.New_row("CPC")
            For tr_cam = 0 To Trp_Reg_Des.Table.Columns.Count - 1
                Trp_Reg_Des(tr_cam) = Trp_Reg_Ori(tr_cam)
            Next

            Trp_Reg_Des("TIPCPC") = "0"
            Dim Defecto As Boolean
            Trp_Reg_Des("NUMCPC") = Contador_Acu(Defecto, "", "G", 1)
            Trp_Tablas_1 = Datos.Get_Cli(Defecto, Trp_Reg_Ori("CLICPC"), "*")

            Trp_Reg_Des("IVACPC") = Trp_Tablas_1.Tables(0).Rows(0)("IVACLI")
            Trp_Reg_Des("REQCPC") = Trp_Tablas_1.Tables(0).Rows(0)("REQCLI")

            Datos.Graba("CPC", Trp_Reg_Des, "A")

            Datos.Sql("UPDATE DPC SET TIPDPC = '0', CDCDPC = " & Trp_Reg_Des("NUMCPC") & " WHERE DOCDPC = '" & Literal_Sql_Acum(Trp_Reg_Ori("DOCCPC")) & "' AND TIPDPC = '" & Literal_Sql_Acum(Trp_Reg_Ori("TIPCPC")) & "' AND CDCDPC = " & Trp_Reg_Ori("NUMCPC"), , False, True)

            Actualiza_Totales_Doc("E", Trp_Reg_Ori("DOCCPC"), Trp_Reg_Ori("TIPCPC"), Trp_Reg_Ori("NUMCPC"), -1, No_Hagas_Activated, True)
            Actualiza_Totales_Doc("E", Trp_Reg_Des("DOCCPC"), Trp_Reg_Des("TIPCPC"), Trp_Reg_Des("NUMCPC"), -1, No_Hagas_Activated, True)

            Datos.Sql("UPDATE CPC SET TXTCPC = 'PASADO', NRECPC = '" & Literal_Sql_Acum(Trp_Reg_Des("NUMCPC")) & "', ESTCPC = 'X' WHERE DOCCPC = '" & Literal_Sql_Acum(Trp_Reg_Ori("DOCCPC")) & "' AND TIPCPC = '" & Literal_Sql_Acum(Trp_Reg_Ori("TIPCPC")) & "' AND NUMCPC = " & Trp_Reg_Ori("NUMCPC"), , False, True)
        Next

        If Not Ejecutando_Tarea Then MsgBox("Se ha convertido " & Total & " PEDIDOes")

    End Sub
    ''' <summary>
    ''' Moves detail line Lin of the type '0' CFC invoices matched by the filter into a type '1'
    ''' invoice for the same client.
    ''' </summary>
    Private Sub Cambia_Tipo_Linea_Factura_Cliente_01(Doc As String, Tip As String, Num As String, Lin As String)

        Dim Trp_Tablas As DataSet
        Dim Trp_Tablas_1 As DataSet

        Dim Trp_Reg_Ori As DataRow
        Dim Trp_Reg_Des As DataRow
        Dim tr_cam As Integer
        Dim Total As Integer = 0
        Dim Where As String = ""
        If Nada(Doc) = False Or Nada(Tip) = False Or Nada(Num) = False Then
            Where = Where + Construct(Doc, "DOCCFC", "A") + Construct(Tip, "TIPCFC", "A") + Construct(Num, "NUMCFC", "N")
        End If
        ' With no Doc, Tip or Num, nothing is selected, so an unfiltered call converts no lines.
        If Where <> "" Then

            Trp_Tablas = Datos.Sel("SELECT * FROM CFC WHERE ESTCFC <> 'X' AND TIPCFC = '0' " + Where)

            For Each Trp_Reg_Ori In Trp_Tablas.Tables(0).Rows

                Total = Total + 1

                ' Matches the target on the Doc parameter rather than on the origin's DOCCFC, and
                ' ignores any invoice marked 'X'.
                Trp_Tablas_1 = Datos.Sel("SELECT * FROM CFC WHERE DOCCFC = '" & Literal_Sql_Acum(Doc) & "' AND TIPCFC = '1' AND CLICFC = " & Trp_Reg_Ori("CLICFC") & " AND ESTCFC <> 'X'")
                ' The first open type '1' invoice for the client receives the line, so repeated
                ' moves gather into one invoice.
                If Trp_Tablas_1.Tables(0).Rows.Count > 0 Then
                    Trp_Reg_Des = Trp_Tablas_1.Tables(0).Rows(0)
                Else
                    Trp_Reg_Des = Datos.New_row("CFC")
                    For tr_cam = 0 To Trp_Reg_Des.Table.Columns.Count - 1
                        Trp_Reg_Des(tr_cam) = Trp_Reg_Ori(tr_cam)
                    Next
                    Trp_Reg_Des("TIPCFC") = "1"

                    Dim Defecto As Boolean
                    ' A created invoice gets a number from counter 13, with SIISNCFC, IVACFC and
                    ' REQCFC set to "N". The Get_Cli result is not used.
                    Trp_Reg_Des("NUMCFC") = Contador_Acu(Defecto, "", "G", 13)

                    Trp_Reg_Des("SIISNCFC") = "N"

                    Datos.Get_Cli(Defecto, Trp_Reg_Ori("CLICFC"), "*")

                    Trp_Reg_Des("IVACFC") = "N"
                    Trp_Reg_Des("REQCFC") = "N"

                    Datos.Graba("CFC", Trp_Reg_Des, "A")

                End If

                Datos.Sql("UPDATE DFC SET TIPDFC = '1', CDCDFC = " & Trp_Reg_Des("NUMCFC") & ", LINDFC = " & Valor(Sel_Valores("", "SELECT 10+ISNULL(MAX(LINDFC),0) FROM DFC WHERE DOCDFC = @P1 AND TIPDFC = '1' AND CDCDFC = @P2", Trp_Reg_Des("DOCCFC"), Trp_Reg_Des("NUMCFC")).Tables(0).Rows(0)(0)) & " WHERE DOCDFC = '" & Literal_Sql_Acum(Trp_Reg_Ori("DOCCFC")) & "' AND TIPDFC = '" & Literal_Sql_Acum(Trp_Reg_Ori("TIPCFC")) & "' AND CDCDFC = " & Trp_Reg_Ori("NUMCFC") & " AND LINDFC = " & Valor(Lin), , False, True)
                Actualiza_Totales_Doc("E", Trp_Reg_Ori("DOCCFC"), Trp_Reg_Ori("TIPCFC"), Trp_Reg_Ori("NUMCFC"), -1, No_Hagas_Activated, True)
                Actualiza_Totales_Doc("E", Trp_Reg_Des("DOCCFC"), Trp_Reg_Des("TIPCFC"), Trp_Reg_Des("NUMCFC"), -1, No_Hagas_Activated, True)
            Next

        End If

    End Sub
    ''' <summary>
    ''' Follows the same steps over CAC and DAC, but the target must also be dated Glo_Hoy. A
    ''' created header takes today's date and time and a number from counter 12, so each day has its
    ''' own type '1' note per client.
    ''' </summary>
    Private Sub Cambia_Tipo_Linea_Albaran_Cliente_01(Doc As String, Tip As String, Num As String, Lin As String)

        Dim Trp_Tablas As DataSet
        Dim Trp_Tablas_1 As DataSet

        Dim Trp_Reg_Ori As DataRow
        Dim Trp_Reg_Des As DataRow
        Dim tr_cam As Integer
        Dim Total As Integer = 0
        Dim Where As String = ""
        Dim Lin_Fic As Integer
        If Nada(Doc) = False Or Nada(Tip) = False Or Nada(Num) = False Then
            Where = Where + Construct(Doc, "DOCCAC", "A") + Construct(Tip, "TIPCAC", "A") + Construct(Num, "NUMCAC", "N")
        End If
        If Where <> "" Then

            Trp_Tablas = Datos.Sel("SELECT * FROM CAC WHERE ESTCAC <> 'X' AND TIPCAC = '0' " + Where)

            For Each Trp_Reg_Ori In Trp_Tablas.Tables(0).Rows

                Total = Total + 1

                Trp_Tablas_1 = Datos.Sel("SELECT * FROM CAC WHERE DOCCAC = '" & Literal_Sql_Acum(Doc) & "' AND TIPCAC = '1' AND CLICAC = " & Trp_Reg_Ori("CLICAC") & " AND FECCAC = '" & Glo_Hoy & "' AND ESTCAC <> 'X'")
                If Trp_Tablas_1.Tables(0).Rows.Count > 0 Then
                    Trp_Reg_Des = Trp_Tablas_1.Tables(0).Rows(0)
                Else
                    Trp_Reg_Des = Datos.New_row("CAC")
                    For tr_cam = 0 To Trp_Reg_Des.Table.Columns.Count - 1
                        Trp_Reg_Des(tr_cam) = Trp_Reg_Ori(tr_cam)
                    Next
                    Trp_Reg_Des("FECCAC") = Glo_Hoy
                    Trp_Reg_Des("HORCAC") = Hora()
                    Trp_Reg_Des("TIPCAC") = "1"

                    Dim Defecto As Boolean
                    Trp_Reg_Des("NUMCAC") = Contador_Acu(Defecto, "", "G", 12)

                    Datos.Get_Cli(Defecto, Trp_Reg_Ori("CLICAC"), "*")

                    Trp_Reg_Des("IVACAC") = "N"
                    Trp_Reg_Des("REQCAC") = "N"

                    Datos.Graba("CAC", Trp_Reg_Des, "A")

                End If
                ' The line number is taken as the highest DAC line on the target plus 10, computed
                ' before the move.
                Lin_Fic = Valor(Datos.Sel("SELECT 10+ISNULL(MAX(LINDAC),0) FROM DAC WHERE DOCDAC = '" & Literal_Sql_Acum(Trp_Reg_Ori("DOCCAC")) & "' AND TIPDAC = '1' AND CDCDAC = " & Trp_Reg_Des("NUMCAC")).Tables(0).Rows(0)(0))
                ' The origin number is put in front of TEXDAC, so the moved line shows where it
                ' came from: origin 57 with text "ABC" gives "57ABC", and with no text gives "57".
                Datos.Sql("UPDATE DAC SET TIPDAC = '1', CDCDAC = " & Trp_Reg_Des("NUMCAC") & ", LINDAC = " & Lin_Fic & ", TEXDAC = '" & Literal_Sql_Acum(Trp_Reg_Ori("NUMCAC")) & "' + ISNULL(TEXDAC,'') WHERE DOCDAC = '" & Literal_Sql_Acum(Trp_Reg_Ori("DOCCAC")) & "' AND TIPDAC = '" & Literal_Sql_Acum(Trp_Reg_Ori("TIPCAC")) & "' AND CDCDAC = " & Trp_Reg_Ori("NUMCAC") & " AND LINDAC = " & Valor(Lin), , , True)

                Actualiza_Totales_Doc("E", Trp_Reg_Ori("DOCCAC"), Trp_Reg_Ori("TIPCAC"), Trp_Reg_Ori("NUMCAC"), -1, No_Hagas_Activated, True)
                Actualiza_Totales_Doc("E", Trp_Reg_Des("DOCCAC"), Trp_Reg_Des("TIPCAC"), Trp_Reg_Des("NUMCAC"), -1, No_Hagas_Activated, True)
            Next

        End If

    End Sub
End Class
