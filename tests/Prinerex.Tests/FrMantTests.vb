Imports Prinerex

' The maintenance form FR_MANT and the routines its screens rest on: search conditions (Construct),
' counters (Contador_Acu), the screen language (Idioma), the user operations log (Controla) and the
' lots with stock (Busca_Lotes_Disponibles). Database tests use PRINEREX_EMPRESA, a SOFYSSQL.TXT line.
Public Class FrMantTests

    Public Sub New()
        ' As an unattended run: no message box may stop a test.
        Comun_Publico.Ejecutando_Tarea = True
        Comun_Publico.Depura_Men = False
        Comun_Publico.SqlServer = True
    End Sub

    ' The patterns a user types in a search (Buscar, then Aceptar): value, operators, ranges, * and ?
    ' wildcards and | alternatives, for text (A), numbers (N) and dates (F).
    <Theory>
    <InlineData("ALB", "A", " AND CAMPO = 'ALB'")>
    <InlineData("AL*", "A", " AND CAMPO LIKE 'AL%'")>
    <InlineData("A?B*", "A", " AND CAMPO LIKE 'A_B%'")>
    <InlineData("<>TIC", "A", " AND CAMPO <> 'TIC'")>
    <InlineData(">=B", "A", " AND CAMPO >= 'B'")>
    <InlineData("O'BRIEN", "A", " AND CAMPO = 'O''BRIEN'")>
    <InlineData("PED|PEW|AL*", "A", " AND (CAMPO = 'PED' OR CAMPO = 'PEW' OR CAMPO LIKE 'AL%')")>
    <InlineData("10:20", "N", " AND CAMPO BETWEEN 10 AND 20")>
    <InlineData("10:", "N", " AND CAMPO >= 10")>
    <InlineData(":20", "N", " AND CAMPO <= 20")>
    <InlineData("<1.234,5", "N", " AND CAMPO < 1234.5")>
    <InlineData("01/03/2024:31/03/2024", "F", " AND CAMPO BETWEEN '01/03/2024' AND '31/03/2024'")>
    <InlineData(">15/03/2024", "F", " AND CAMPO > '15/03/2024'")>
    Public Sub Construct_Patrones_De_Busqueda(Patron As String, Tipo As String, Esperado As String)
        Assert.Equal(Esperado, Comun_Publico.Construct(Patron, "CAMPO", Tipo, False))
    End Sub

    ' Nothing typed gives no condition; a number or a date that is not one gives a condition that
    ' matches nothing, so nothing the user types reaches the SQL as code.
    <Fact>
    Public Sub Construct_Entrada_Erronea()
        Assert.Equal("", Comun_Publico.Construct("", "CAMPO", "A", False))
        Assert.Equal("", Comun_Publico.Construct(DBNull.Value, "CAMPO", "N", False))
        Assert.Equal(" AND 1=0", Comun_Publico.Construct("ABC", "CAMPO", "N", False))
        Assert.Equal(" AND 1=0", Comun_Publico.Construct("1 OR 1=1", "CAMPO", "N", False))
        Assert.Equal(" AND 1=0", Comun_Publico.Construct("31/02/2024", "CAMPO", "F", False))
        Assert.Equal(" AND 1=0", Comun_Publico.Construct("5:X", "CAMPO", "N", False))
        Assert.Equal(" AND (CAMPO = 7 OR 1=0)", Comun_Publico.Construct("7|X", "CAMPO", "N", False))
    End Sub

    ' Printing filters are Crystal selection formulas; when a listing has no SQL condition the
    ' program turns the formula into SQL (Condicion_Crystal_Sql), and it must mean the same.
    <Fact>
    Public Sub Construct_Crystal_Vuelve_A_Sql()
        Dim Formula As String = Comun_Publico.Quita_and(Comun_Publico.Construct("01/03/2024:31/03/2024", "{CDC.FECCDC}", "F", True) &
                                                      Comun_Publico.Construct("PED|AL*", "{CDC.DOCCDC}", "A", True))
        Assert.Equal(" {CDC.FECCDC} in Date (2024,03,01) to Date (2024,03,31) AND ({CDC.DOCCDC} = ""PED"" or {CDC.DOCCDC} like ""AL*"")", Formula)
        Assert.Equal(" CDC.FECCDC BETWEEN '01/03/2024' AND '31/03/2024' AND (CDC.DOCCDC = 'PED' or CDC.DOCCDC like 'AL%')",
                     Comun_Publico.Condicion_Crystal_Sql(Formula))
    End Sub

    ' A number given as text with the decimal comma of the regional settings keeps its decimals under
    ' a numeric mask (formato), as one with a period does.
    <Fact>
    Public Sub Formato_Numero_Con_Coma_Decimal()
        Assert.Equal("0012,50", Comun_Publico.formato("12,5", "0000.00"))
        Assert.Equal("0012,50", Comun_Publico.formato("12.5", "0000.00"))
        Assert.Equal("   12,50", Comun_Publico.formato("12,5", "0.00", 8))
    End Sub

    ' Screen texts are translated with IDITRA in ORDIDITRA order, so a longer phrase listed first wins.
    <Fact>
    Public Sub Idioma_Traduce_En_Orden()
        Dim Ds As New DataSet
        Ds.Tables.Add("IDITRA")
        Ds.Tables(0).Columns.Add("ORIIDITRA") : Ds.Tables(0).Columns.Add("FINIDITRA")
        Ds.Tables(0).Rows.Add("Cliente nuevo", "New customer")
        Ds.Tables(0).Rows.Add("Cliente", "Customer")
        Comun_Publico.DsIDITRA = Ds
        Dim F As New FR_MANT
        Assert.Equal("New customer", F.Idioma("Cliente nuevo"))
        Assert.Equal("Customer: 7", F.Idioma("Cliente: 7"))
        Assert.Equal("", F.Idioma(""))
    End Sub

    ' Document numbers: G gives the next number of the counter (by DRNACU, or by DESACU for a
    ' series), L reads it, R gives a number back only while it is still the last one given, and a
    ' counter that does not exist is an error and gives 0.
    <Fact>
    Public Sub Contador_Acu_Da_El_Siguiente_Numero()
        Dim Err As Boolean
        Conecta_Empresa()
        Try
            Comun_Publico.Sql_Valores("", "DELETE FROM ACU WHERE DRNACU IN (9901, 9902)")
            Comun_Publico.Sql_Valores("", "INSERT INTO ACU (NUMACU, DESACU, DRNACU) VALUES (250000, 'PRUEBAS', 9901)")
            Comun_Publico.Sql_Valores("", "INSERT INTO ACU (NUMACU, DESACU, DRNACU) VALUES (0, 'SERIE-PRUEBAS-R', 9902)")

            Assert.Equal(250001L, Comun_Publico.Contador_Acu(Err, "", "G", 9901))
            Assert.False(Err)
            Assert.Equal(250002L, Comun_Publico.Contador_Acu(Err, "", "G", 9901, "", "", "", "", "", "", ""))
            Assert.Equal(250002L, Comun_Publico.Contador_Acu(Err, "", "L", "9901"))
            Assert.Equal(250001L, Comun_Publico.Contador_Acu(Err, "", "R", 9901, "250002"))
            Assert.Equal(250001L, Comun_Publico.Contador_Acu(Err, "", "R", 9901, "250000"))
            Assert.Equal(1L, Comun_Publico.Contador_Acu(Err, "", "G", 0, "", "", "", "", "", "SERIE-PRUEBAS-R", ""))
            Assert.False(Err)

            Assert.Equal(0L, Comun_Publico.Contador_Acu(Err, "", "G", 0, "", "", "", "", "", "SERIE-NO-EXISTE", ""))
            Assert.True(Err)
        Finally
            Comun_Publico.Sql_Valores("", "DELETE FROM ACU WHERE DRNACU IN (9901, 9902)")
        End Try
    End Sub

    ' With parameter CTR = S every operation is written to CTR with the user; without it, nothing.
    <Fact>
    Public Sub Controla_Anota_Las_Operaciones()
        Conecta_Empresa()
        Comun_Publico.Glo_Usu = "PRUEBAS"
        Try
            Comun_Publico.Control = False
            Comun_Publico.Controla("Consulta M-CLI. (oculta)")
            Comun_Publico.Control = True
            Comun_Publico.Controla("Borra M-CLI. Registro : 7")
            Dim Ds As DataSet = Comun_Publico.Sel_Valores("", "SELECT TXTCTR FROM CTR WHERE USUCTR = @P1", "PRUEBAS")
            Assert.Equal(1, Ds.Tables(0).Rows.Count)
            Assert.Equal("Borra M-CLI. Registro : 7", Trim(Ds.Tables(0).Rows(0)(0)))
        Finally
            Comun_Publico.Control = False
            Comun_Publico.Sql_Valores("", "DELETE FROM CTR WHERE USUCTR = @P1", "PRUEBAS")
        End Try
    End Sub

    ' Lots offered for a line: only those with stock (units or weight) in that warehouse, oldest
    ' entry first, and with a date only those that had come in by then.
    <Fact>
    Public Sub Lotes_Disponibles_Por_Antiguedad()
        Dim Ds As DataSet = Nothing
        Conecta_Empresa()
        Try
            Comun_Publico.Sql_Valores("", "DELETE FROM ARA WHERE ARTARA = 'PRUEBA-LOT'")
            For Each L In {New Object() {"L1", 1, 10, 10, 0, "2024-03-01"}, New Object() {"L2", 1, 5, 0, 0, "2024-03-05"},
                           New Object() {"L3", 1, 3, 1, 0, "2024-03-02"}, New Object() {"L4", 1, 0, 0, 2.5, "2024-03-03"},
                           New Object() {"L5", 2, 9, 0, 0, "2024-03-01"}}
                Comun_Publico.Sql_Valores("", "INSERT INTO ARA (ARTARA, ALMARA, LOTARA, ENTARA, SALARA, PESARA, FECEARA) VALUES ('PRUEBA-LOT', @P1, @P2, @P3, @P4, @P5, @P6)",
                                          L(1), L(0), L(2), L(3), L(4), Date.Parse(L(5), Globalization.CultureInfo.InvariantCulture))
            Next

            Comun_Publico.Busca_Lotes_Disponibles("PRUEBA-LOT", 1, 0, 0, "", Ds)
            Assert.Equal({"L3", "L4", "L2"}, Ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(R) Trim(R("LOTARA"))).ToArray)
            Assert.Equal(2.0, CDbl(Ds.Tables(0).Rows(0)("EXIS")))

            Comun_Publico.Busca_Lotes_Disponibles("PRUEBA-LOT", 1, 0, 0, "", Ds, "", New Date(2024, 3, 4), "")
            Assert.Equal({"L3", "L4"}, Ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(R) Trim(R("LOTARA"))).ToArray)
        Finally
            Comun_Publico.Sql_Valores("", "DELETE FROM ARA WHERE ARTARA = 'PRUEBA-LOT'")
        End Try
    End Sub

    ' The note a test makes on M-CAC (its number, once the screen proposes it), the rows and the counters
    ' that its header moves (TR_CAC_INS) go back at the test's end.
    Private Numero As String = "0"
    Private ReadOnly Deshacer As New Deshacer

    Private Sub En_Albaranes(Prueba As Action(Of FR_MANT))
        ScreensTests.Iniciado = False
        ScreensTests.Inicia()
        Try
            Using Deshacer
                Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
                    Prueba(F)
                    Assert.Empty(M.Textos)
                End Using
            End Using
        Finally
            ScreensTests.Iniciado = False
        End Try
    End Sub

    ' A new note of customer 3 with two lines, each saved at Enter (Graba_Detalle).
    Private Sub Albaran_Con_Dos_Lineas(F As FR_MANT)
        Numero = Albaran_Nuevo(F, Deshacer, "3", "0002|NARANJA VALENCIA KG|2|1,80", "0004|ZUMO DE NARANJA 1 L|1|1,95")
    End Sub

    ' The lines of the test's note as written: line, article and quantity of each.
    Private Function Lineas_Del_Albaran() As String
        Return String.Join(",", Comun_Publico.Sel_Valores("", "SELECT LINDAC, CODDAC, CANDAC FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = @P1 ORDER BY LINDAC", Numero).Tables(0).Rows.Cast(Of DataRow).Select(Function(R) R(0) & " " & Trim(R(1)) & " " & CDbl(R(2))))
    End Function

    Private Shared Function Rejilla(F As FR_MANT) As System.Windows.Forms.DataGrid
        Return CType(GetType(FR_MANT).GetField("Grid", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F), Array).GetValue(F.Gi("DAC"))
    End Function

    ' A third line added to a note of two and cancelled: the grid's caption and the status line count the
    ' two lines left.
    <Fact>
    Public Sub Linea_Cancelada_Deja_La_Cuenta_De_Lineas()
        En_Albaranes(Sub(F)
                         Albaran_Con_Dos_Lineas(F)
                         ScreensTests.Paso(F, "Inserta_Linea", F.Gi("DAC"))
                         ScreensTests.Paso(F, "Cancela_Detalle", F.Gi("DAC"), "GRIDTEXT_KEYDOWN")
                         Assert.Equal("LISTA DAC 2 DE 2 ### DAC ### Línea 2 de 2", Rejilla(F).CaptionText & " " & F.Msg2.Text)
                    End Sub)
    End Sub

    ' A new note saved with its first line still typed (no Enter): Grabar writes the line and the header.
    <Fact>
    Public Sub Albaran_Grabado_Con_La_Primera_Linea_Sin_Entrar()
        En_Albaranes(Sub(F)
                         Numero = Albaran_Nuevo(F, Deshacer, "3")
                         Linea_Tecleada(F, "0002|NARANJA VALENCIA KG|2|1,80")
                         Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
                         Assert.Equal("1 0002 2", Lineas_Del_Albaran())
                     End Sub)
    End Sub

    ' A save that the form's before-save actions cancel (AAGFRM) leaves the screen no longer saving.
    <Fact>
    Public Sub Grabar_Cancelado_Deja_De_Grabar()
        En_Albaranes(Sub(F)
                         Numero = Albaran_Nuevo(F, Deshacer, "3")
                         Dim Frm As DataRow = CType(GetType(FR_MANT).GetField("Fila_Frm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F), DataRow())(0)
                         Dim Antes As Object = Frm("AAGFRM")
                         Try
                             Frm("AAGFRM") = "(FUN-CANCELA-AC=)"
                             Assert.False(ScreensTests.Paso(F, "Graba_Datos", ""))
                             Assert.False(F.Grabando_Datos)
                         Finally
                             Frm("AAGFRM") = Antes
                         End Try
                     End Sub)
    End Sub

    ' At a new document's first line its header is written only as Grabar writes it: a note with no
    ' customer (M-CAC), or an entry with the key of one on file (M-CAS, set up by the test and gone at its
    ' end), writes neither header nor line, and the status line says what Grabar says.
    <Fact>
    Public Sub Primera_Linea_Sin_Cabecera_Valida_No_Se_Graba()
        En_Albaranes(Sub(F)
                         Numero = Albaran_Nuevo(F, Deshacer, "")
                         Linea_Tecleada(F, "0002|NARANJA VALENCIA KG|2|1,80")
                         ScreensTests.Paso(F, "Graba_Detalle", F.Gi("DAC"), True, True)
                         Dim Mensaje As String = F.Msg2.Text
                         Assert.Equal("", Lineas_Del_Albaran())
                         Assert.Equal(0, Comun_Publico.Sel_Valores("", "SELECT NUMCAC FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = @P1", Numero).Tables(0).Rows.Count)
                         Assert.False(ScreensTests.Paso(F, "Graba_Datos", ""))
                         Assert.Equal(F.Msg2.Text, Mensaje)
                         Assert.Contains("CLICAC", Mensaje)
                         Deshacer.Filas("DELETE FROM DAS WHERE TIPDAS = '8' AND ASIDAS = 990531; DELETE FROM CAS WHERE TIPCAS = '8' AND ASICAS = 990531",
                                        "INSERT INTO CAS (TIPCAS, ASICAS, NUMCAS, FECCAS, DIACAS) VALUES ('8', 990531, 0, '2026-01-20', 0)",
                                        "INSERT INTO DAS (TIPDAS, ASIDAS, LINDAS, CUEDAS, COADAS, IMPDAS) VALUES ('8', 990531, 10, '430.3', 'D', 121)")
                         Using A As FR_MANT = ScreensTests.Abre("M-CAS")
                             ScreensTests.Paso(A, "Tb_Consulta")
                             ScreensTests.Paso(A, "Selecciona", False, "", "", "", "")
                             ScreensTests.Paso(A, "Boton_Click", A.Boton("HER-ALT"), EventArgs.Empty)
                             A.Texto("TIPCAS").Text = "8" : A.Texto("ASICAS").Text = "990531" : A.Texto("NUMCAS").Text = "0"
                             ScreensTests.Paso(A, "Inserta_Linea", A.Gi("DAS"))
                             A.Texto("LINDAS").Text = "20" : A.Texto("CUEDAS").Text = "700.0" : A.Texto("COADAS").Text = "H" : A.Texto("IMPDAS").Text = "121"
                             ScreensTests.Paso(A, "Graba_Detalle", A.Gi("DAS"), True, True)
                             Assert.Equal("<< AVISO >> *** asiento 8 990531 no se pudo grabar ***", A.Msg2.Text)
                             Assert.Equal(1, Comun_Publico.Sel_Valores("", "SELECT LINDAS FROM DAS WHERE TIPDAS = '8' AND ASIDAS = 990531").Tables(0).Rows.Count)
                         End Using
                     End Sub)
    End Sub

    ' Once a new note's header is written (at its first line) its key can't be retyped: its key texts are
    ' locked.
    <Fact>
    Public Sub Clave_Bloqueada_Tras_La_Primera_Linea()
        En_Albaranes(Sub(F)
                         Albaran_Con_Dos_Lineas(F)
                         Assert.True({"DOCCAC", "TIPCAC", "NUMCAC"}.All(Function(T) F.Texto(T).ReadOnly))
                     End Sub)
    End Sub

    ' After a cancelled line the grid goes on as before: the next line takes the next number, and a line
    ' picked in the grid is the one edited and the one deleted.
    <Fact>
    Public Sub Rejilla_Sigue_Tras_Una_Linea_Cancelada()
        En_Albaranes(Sub(F)
                         Dim G As Short = F.Gi("DAC")
                         Albaran_Con_Dos_Lineas(F)
                         ScreensTests.Paso(F, "Inserta_Linea", G)
                         ScreensTests.Paso(F, "Cancela_Detalle", G, "GRIDTEXT_KEYDOWN")
                         Linea_Tecleada(F, "0003|AGUA MINERAL 1,5 L|1|0,65")
                         Assert.Equal("3", F.Texto("LINDAC").Text)
                         ScreensTests.Paso(F, "Graba_Detalle", G, True, True)
                         Rejilla(F).CurrentRowIndex = 0
                         F.Texto("CANDAC").Text = "5"
                         ScreensTests.Paso(F, "Graba_Detalle", G, True, True)
                         Rejilla(F).CurrentRowIndex = 1
                         ScreensTests.Paso(F, "Bajas_Grid_Linea", "DAC", True)
                         Assert.Equal("1 0002 5,3 0003 1", Lineas_Del_Albaran())
                     End Sub)
    End Sub

End Class
