Imports System.Reflection
Imports Prinerex

' Lists, grids and documents on the shipped screens (db/config.sql), opened as ScreensTests opens
' them. Past the licence gate the tests take the steps the load and the buttons take: Selecciona
' is the load's first read of the list, Buscar/Aceptar HER-BUS/HER-ACE, Altas HER-ALT,
' Inserta_Linea and Graba_Detalle a new line of a grid, Graba_Datos HER-GRA, Cancelar HER-CAN.
Public Class DocumentosTests
    Implements IDisposable

    ' Other test classes leave the program's shared state (parameters, keys, connection, loaded
    ' screens) their own way, and so do these: each test starts with the configuration loaded anew
    ' and leaves it to be loaded anew.
    Public Sub New()
        ScreensTests.Iniciado = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Deshacer.Dispose()
        ScreensTests.Iniciado = False
        Comun_Publico.Glo_Tallas = False
    End Sub

    ' What a test leaves in the shared databases, put back at its end.
    Private ReadOnly Deshacer As New Deshacer

    Private Shared Function Codigos(F As FR_MANT, Columna As String) As String
        Dim Lista As DataSet = GetType(FR_MANT).GetField("ListaDs", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F)
        Return String.Join(",", Lista.Tables(0).Rows.Cast(Of DataRow).Select(Function(R) Trim(R(Columna))))
    End Function

    ' The list read again (a second search) keeps its column styles and finds the rows of each
    ' condition; the first condition does not carry into the second.
    <Fact>
    Public Sub Busqueda_Repetida_Encuentra_Cada_Condicion()
        Using F As FR_MANT = ScreensTests.Abre("M-ART"), M As New Mensajes_Del_Programa
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Buscar")
            F.Texto("DESART").Text = "*NARANJA*"
            ScreensTests.Paso(F, "Aceptar", "", "", "")
            Assert.Equal("0002,0004", Codigos(F, "CODART"))
            ScreensTests.Paso(F, "Buscar")
            F.Texto("CODART").Text = "0002:0004"
            ScreensTests.Paso(F, "Aceptar", "", "", "")
            Assert.Equal("0002,0003,0004", Codigos(F, "CODART"))
            Assert.Empty(M.Textos)
        End Using
    End Sub

    ' HER-ACE with functions of its own (here a row written): they run once, and the search is done.
    <Fact>
    Public Sub Aceptar_Con_Funciones_Las_Hace_Una_Vez()
        Dim Ok As Boolean
        Using F As FR_MANT = ScreensTests.Abre("M-ART"), M As New Mensajes_Del_Programa
            Datos.Sql("DROP TABLE ACETEST", "", Ok, False)
            Datos.Sql("CREATE TABLE ACETEST (CODACE INT)", "", Ok, False)
            Try
                ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
                ScreensTests.Paso(F, "Buscar")
                F.Texto("DESART").Text = "*NARANJA*"
                F.Boton("HER-ACE").Acc = "(FUN-INSTRUCSQL=INSERT INTO ACETEST (CODACE) VALUES (1))"
                ScreensTests.Paso(F, "Boton_Click", F.Boton("HER-ACE"), EventArgs.Empty)
                Assert.Equal("1", CStr(Comun_Publico.Sel_Valores("", "SELECT COUNT(*) FROM ACETEST").Tables(0).Rows(0)(0)))
                Assert.Equal("0002,0004", Codigos(F, "CODART"))
            Finally
                Datos.Sql("DROP TABLE ACETEST", "", Ok, False)
            End Try
        End Using
    End Sub

    ' A new delivery note with two lines (HER-ALT, the buttons as the load leaves them) is saved (its
    ' grid read again after each step) and found again with its lines. After the first line the grid
    ' changes row (Mono's grid stayed on row 0): line 1 picked shows line 1, and line 2 picked takes a
    ' new quantity.
    <Fact>
    Public Sub Albaran_Nuevo_Con_Dos_Lineas()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
            Dim Numero As String = Albaran_Nuevo(F, Deshacer, "3", "0002|NARANJA VALENCIA KG|2|1,80", "0004|ZUMO DE NARANJA 1 L|1|1,95")
            Dim G As Short = F.Gi("DAC")
            ' A line picked in the grid: its current row, which a click on the row sets.
            Dim Rejilla As System.Windows.Forms.DataGrid = CType(GetType(FR_MANT).GetField("Grid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F), Array).GetValue(G)
            Rejilla.CurrentRowIndex = 0
            Assert.Equal("0002", F.Texto("CODDAC").Text)
            Rejilla.CurrentRowIndex = 1
            F.Texto("CANDAC").Text = "3"
            ScreensTests.Paso(F, "Graba_Detalle", G, True, True)
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            ScreensTests.Paso(F, "Cancelar")
            ScreensTests.Paso(F, "Buscar")
            F.Texto("NUMCAC").Text = Numero
            ScreensTests.Paso(F, "Aceptar", "", "", "")
            F.Tab.SelectedIndex = 1
            Assert.Equal("3", Trim(F.Texto("CLICAC").Text))
            Assert.Equal("0002 2,0004 3", String.Join(",", ScreensTests.Lineas(F, "DAC").Rows.Cast(Of DataRow).Select(Function(R) Trim(R("CODDAC")) & " " & CDbl(R("CANDAC")))))
            Assert.Empty(M.Textos)
        End Using
    End Sub

    ' A new note of Cliente, keyed in as the user keys it (its key, the text, leaving it), with one line
    ' of 21,75 at 10 % (article 0004), saved: its header's totals.
    Private Function Albaran_De_21_75(F As FR_MANT, Cliente As String) As DataRow
        Dim Numero As String = Albaran_Nuevo(F, Deshacer, "")
        ScreensTests.Paso(F, "Text_KeyDown", F.Texto("CLICAC"), New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.D0 + CInt(Cliente)))
        F.Texto("CLICAC").Text = Cliente
        ScreensTests.Paso(F, "Text_LostFocus", F.Texto("CLICAC"), EventArgs.Empty)
        Linea_Tecleada(F, "0004|ZUMO DE NARANJA 1 L|1|21,75")
        ScreensTests.Paso(F, "Graba_Detalle", F.Gi("DAC"), True, True)
        Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
        Return Comun_Publico.Sel_Valores("", "SELECT IIVCAC, IRECAC, TOTCAC FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = @P1", Numero).Tables(0).Rows(0)
    End Function

    ' The note of 21,75 at 10 % of customer 2, without surcharge: its VAT, 2,175, rounds up to 2,18
    ' and its total is 23,93 (the half cent was lost as a Double's 2,17499...).
    <Fact>
    Public Sub Albaran_Con_Medio_Centimo_De_Iva_Redondea_Arriba()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
            Dim Cabecera As DataRow = Albaran_De_21_75(F, "2")
            Assert.Equal(2.18D, CDec(Cabecera("IIVCAC")))
            Assert.Equal(23.93D, CDec(Cabecera("TOTCAC")))
            Assert.Empty(M.Textos)
        End Using
    End Sub

    ' The same note of customer 3, with surcharge (REQCLI S): the note takes it from the customer
    ' keyed in (CLICAC's link fills REQCAC), so 1,4 % of 21,75 (0,30) goes on the VAT: 24,23.
    <Fact>
    Public Sub Albaran_De_Cliente_Con_Recargo_Lleva_El_Recargo()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
            Dim Cabecera As DataRow = Albaran_De_21_75(F, "3")
            Assert.Equal(0.3D, CDec(Cabecera("IRECAC")))
            Assert.Equal(24.23D, CDec(Cabecera("TOTCAC")))
            Assert.Empty(M.Textos)
        End Using
    End Sub

    ' The shipped note ALB-0-1 (three lines, total 15,82) gets a line while it is modified: the
    ' line takes number 4 and its amount, and the header totals are recomputed from the lines; then a
    ' second note, on the same screen.
    <Fact>
    Public Sub Albaran_Existente_Suma_Una_Linea()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
            Dim Cabecera As DataTable = Comun_Publico.Sel_Valores("", "SELECT * FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = 1").Tables(0)
            ScreensTests.Paso(F, "Selecciona", False, "DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = 1", "", "", "")
            F.Tab.SelectedIndex = 1
            ScreensTests.Paso(F, "Modifica")
            Dim G As Short = F.Gi("DAC")
            F.Procesa_Funcion("(FUN-AÑADELINEA=DAC)")
            Assert.Equal("4", F.Texto("LINDAC").Text)
            F.Texto("CODDAC").Text = "0004" : F.Texto("DESDAC").Text = "ZUMO DE NARANJA 1 L"
            F.Texto("CANDAC").Text = "2" : F.Texto("PREDAC").Text = "1,95"
            ScreensTests.Paso(F, "Graba_Detalle", G, True, True)
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            Dim Lineas As DataTable = Datos.Sel("SELECT LINDAC, TOTDAC FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = 1 ORDER BY LINDAC", "", Comun_Publico.SqlDatos).Tables(0)
            Assert.Equal("1,2,3,4", String.Join(",", Lineas.Rows.Cast(Of DataRow).Select(Function(R) CStr(R(0)))))
            Assert.Equal(3.9D, CDec(Lineas.Rows(3)(1)))
            ' Bases 6,50 (21 %), 7,15 (10 %) and 4,20 (4 %): 17,85 + 2,26.
            Assert.Equal(20.11D, CDec(Datos.Sel("SELECT TOTCAC FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = 1", "", Comun_Publico.SqlDatos).Tables(0).Rows(0)(0)))
            ' A second saved note, found with Buscar on the same screen, takes its line too.
            Comun_Publico.Sql_Valores("", "INSERT INTO CAC (DOCCAC, TIPCAC, NUMCAC, CLICAC, FECCAC, ESTCAC, FPACAC, AGECAC, DIECAC) VALUES ('ALB', '0', 990201, 2, @P1, 'P', 1, 1, 1)", Date.Today)
            Comun_Publico.Sql_Valores("", "INSERT INTO DAC (DOCDAC, TIPDAC, CDCDAC, LINDAC, CODDAC, DESDAC, CANDAC, PREDAC, TOTDAC) VALUES ('ALB', '0', 990201, 1, '0003', 'AGUA MINERAL 1,5 L', 2, 0.65, 1.30)")
            ScreensTests.Paso(F, "Buscar")
            F.Texto("NUMCAC").Text = "990201"
            ScreensTests.Paso(F, "Aceptar", "", "", "")
            F.Tab.SelectedIndex = 1
            ScreensTests.Paso(F, "Modifica")
            F.Procesa_Funcion("(FUN-AÑADELINEA=DAC)")
            F.Texto("CODDAC").Text = "0004" : F.Texto("DESDAC").Text = "ZUMO DE NARANJA 1 L" : F.Texto("CANDAC").Text = "1" : F.Texto("PREDAC").Text = "1,95"
            ScreensTests.Paso(F, "Graba_Detalle", G, True, True)
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            Assert.Equal("2", CStr(Comun_Publico.Sel_Valores("", "SELECT COUNT(*) FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = 990201").Tables(0).Rows(0)(0)))
            Assert.Empty(M.Textos)
            ' The note is left as the test found it (its header too), and the second one goes, for the other tests that read them.
            Datos.Sql("DELETE FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND (CDCDAC = 1 AND LINDAC = 4 OR CDCDAC = 990201)", Comun_Publico.SqlDatos)
            Datos.Sql("DELETE FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = 990201", Comun_Publico.SqlDatos)
            Comun_Publico.Sql_Valores("", "UPDATE CAC SET " & String.Join(", ", Cabecera.Columns.Cast(Of DataColumn).Select(Function(C, I) C.ColumnName & " = @P" & (I + 1))) &
                                      " WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = 1", Cabecera.Rows(0).ItemArray)
        End Using
    End Sub

    ' A note saved on M-CAC takes the number the screen proposes (the last one plus one), with the
    ' counter (ACU 2) where the last note left it; then a type 1 note passed to type 0
    ' (FUN-CAMBALBC10) and a scale ticket (the number Dibal's collection draws), numbered by the
    ' counter, each take a number of their own, and the note keeps its one line.
    <Fact>
    Public Sub Albaran_De_Pantalla_Y_Los_Numerados_Por_Contador_No_Comparten_Numero()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
            Deshacer.Contadores()
            Comun_Publico.Sql_Valores("", "UPDATE ACU SET NUMACU = (SELECT MAX(NUMCAC) FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0') WHERE DRNACU = 2")
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Altas")
            Dim Numero As String = F.Texto("NUMCAC").Text
            Deshacer.Documento_Hecho("CAC", "DAC", "ALB", "0", Numero)
            F.Texto("CLICAC").Text = "3"
            ScreensTests.Paso(F, "Inserta_Linea", F.Gi("DAC"))
            F.Texto("CODDAC").Text = "0003" : F.Texto("DESDAC").Text = "AGUA MINERAL 1,5 L" : F.Texto("CANDAC").Text = "1" : F.Texto("PREDAC").Text = "0,65"
            ScreensTests.Paso(F, "Graba_Detalle", F.Gi("DAC"), True, True)
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            Deshacer.Documento_Hecho("CAC", "DAC", "ALB", "1", 990301, True)
            Comun_Publico.Sql_Valores("", "INSERT INTO CAC (DOCCAC, TIPCAC, NUMCAC, CLICAC, FECCAC, ESTCAC, FPACAC, AGECAC, DIECAC) VALUES ('ALB', '1', 990301, 2, @P1, 'P', 1, 1, 1)", Date.Today)
            Comun_Publico.Sql_Valores("", "INSERT INTO DAC (DOCDAC, TIPDAC, CDCDAC, LINDAC, CODDAC, DESDAC, CANDAC, PREDAC, TOTDAC) VALUES ('ALB', '1', 990301, 1, '0004', 'ZUMO DE NARANJA 1 L', 1, 1.95, 1.95)")
            F.Procesa_Funcion("(FUN-CAMBALBC10=|ALB|1|990301)")
            Dim Pasado As String = Trim(CStr(Comun_Publico.Sel_Valores("", "SELECT NRECAC FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '1' AND NUMCAC = 990301").Tables(0).Rows(0)(0)))
            Deshacer.Documento_Hecho("CAC", "DAC", "ALB", "0", Pasado)
            Assert.Equal("1", CStr(Comun_Publico.Sel_Valores("", "SELECT COUNT(*) FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = @P1", Numero).Tables(0).Rows(0)(0)))
            Assert.Equal(3, New HashSet(Of String)({Numero, Pasado, CStr(Dibal.Numero_Ticket_Dibal())}).Count)
            Assert.Equal("Se ha convertido 1 albaranes", String.Join(" ## ", M.Textos))
        End Using
    End Sub

    ' The customer of a new note is picked on M-CLI: the CLIENTE button opens it, F12 (Envia)
    ' sends the chosen CODCLI back and the note takes it in CLICAC.
    <Fact>
    Public Sub Albaran_Toma_El_Cliente_Elegido_En_Clientes()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Altas")
            F.Boton("CLIENTE").Enabled = True ' la licencia lo deja apagado
            ScreensTests.Paso(F, "Boton_Click", F.Boton("CLIENTE"), EventArgs.Empty)
            Dim C As FR_MANT = Comun_Publico.Forms(Comun_Publico.IForm(F.Boton("CLIENTE").Enl)).Panta
            ' The send the button asks for (Boton_Click's Comm_Envio, which M-CLI's licence gate
            ' clears), taken as M-CLI takes it when it is painted.
            C.Procesa_Funcion("(FUN-PREP-ENVIO=M-CAC|M-CLI|0|" & F.Boton("CLIENTE").Cam & ")")
            ScreensTests.Paso(C, "Selecciona", False, "CODCLI = 3", "", "", "")
            ScreensTests.Paso(C, "Envia")
            ScreensTests.Paso(F, "Procesa_Envio")
            Assert.Equal("3", F.Texto("CLICAC").Text)
            Assert.Empty(M.Textos)
        End Using
    End Sub

    ' The document on screen passes on to the next one with its button (FUN-ENLACE-C-A): the number
    ' of the new document is the one the source keeps as its destination (VA3).
    Private Shared Function Pasa_Al_Siguiente(F As FR_MANT, Cab As String, Doc As String, Numero As String) As String
        ScreensTests.Paso(F, "Cancelar")
        ScreensTests.Paso(F, "Buscar")
        F.Texto("DOC" & Cab).Text = Doc
        F.Texto("NUM" & Cab).Text = Numero
        ScreensTests.Paso(F, "Aceptar", "", "", "")
        F.Tab.SelectedIndex = 1
        F.Boton("ENLACE").Enabled = True ' la licencia lo deja apagado
        ScreensTests.Paso(F, "Boton_Click", F.Boton("ENLACE"), EventArgs.Empty)
        Return CStr(Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT VA3" & Cab & " FROM " & Cab & " WHERE DOC" & Cab & " = @P1 AND NUM" & Cab & " = @P2", Doc, Numero).Tables(0).Rows(0)(0)).Trim
    End Function

    ' A customer order with two lines, made on M-CPC, becomes a delivery note with its button and the
    ' note an invoice with M-CAC's, numbered by their counters (ACU 2 and 3): each with the lines 1 and
    ' 2, their amounts and the totals; the order is left served and the note invoiced (state X).
    <Fact>
    Public Sub Pedido_Pasa_A_Albaran_Y_El_Albaran_A_Factura()
        Dim Pedido, Albaran, Factura As String
        Using M As New Mensajes_Del_Programa
            Using F As FR_MANT = ScreensTests.Abre("M-CPC")
                Deshacer.Contadores()
                ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
                ScreensTests.Paso(F, "Altas")
                Pedido = F.Texto("NUMCPC").Text
                Deshacer.Documento_Hecho("CPC", "DPC", "PED", "0", Pedido)
                F.Texto("CLICPC").Text = "2"
                For Each Linea In {"0002|NARANJA VALENCIA KG|2|1,80", "0004|ZUMO DE NARANJA 1 L|1|1,95"}
                    Dim V() As String = Linea.Split("|"c)
                    ScreensTests.Paso(F, "Inserta_Linea", F.Gi("DPC"))
                    F.Texto("CODDPC").Text = V(0) : F.Texto("DESDPC").Text = V(1) : F.Texto("CANDPC").Text = V(2) : F.Texto("PREDPC").Text = V(3)
                    ScreensTests.Paso(F, "Graba_Detalle", F.Gi("DPC"), True, True)
                Next
                Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
                Albaran = Pasa_Al_Siguiente(F, "CPC", "PED", Pedido)
                Deshacer.Documento_Hecho("CAC", "DAC", "ALB", "0", Albaran)
            End Using
            Using F As FR_MANT = ScreensTests.Abre("M-CAC")
                ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
                Factura = Pasa_Al_Siguiente(F, "CAC", "ALB", Albaran)
                Deshacer.Documento_Hecho("CFC", "DFC", "FAC", "0", Factura)
            End Using
            Assert.Empty(M.Textos)
        End Using
        Assert.Equal(Albaran & " " & Factura, String.Join(" ", Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT NUMACU FROM ACU WHERE DRNACU IN (2, 3) ORDER BY DRNACU").Tables(0).Rows.Cast(Of DataRow).Select(Function(R) CStr(R(0)))))
        ' Bases 3,60 (4 %) and 1,95 (10 %): 5,55 + 0,34.
        For Each Documento In {"CPC|DPC|PED|X|" & Pedido, "CAC|DAC|ALB|X|" & Albaran, "CFC|DFC|FAC|P|" & Factura}
            Dim D() As String = Documento.Split("|"c)
            Dim C As DataRow = Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT EST" & D(0) & ", BAI" & D(0) & ", IIV" & D(0) & ", TOT" & D(0) & " FROM " & D(0) & " WHERE DOC" & D(0) & " = @P1 AND NUM" & D(0) & " = @P2", D(2), D(4)).Tables(0).Rows(0)
            Dim L As DataTable = Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT LIN" & D(1) & ", COD" & D(1) & ", TOT" & D(1) & " FROM " & D(1) & " WHERE DOC" & D(1) & " = @P1 AND CDC" & D(1) & " = @P2 ORDER BY 1", D(2), D(4)).Tables(0)
            Assert.Equal(D(3) & " 5,55 0,34 5,89", String.Join(" ", C(0), CDbl(C(1)), CDbl(C(2)), CDbl(C(3))))
            Assert.Equal("1 0002 3,6|2 0004 1,95", String.Join("|", L.Rows.Cast(Of DataRow).Select(Function(R) String.Join(" ", R(0), Trim(R(1)), CDbl(R(2))))))
        Next
    End Sub

    ' Each of the other document screens saves a new document of its own with a line, numbered and
    ' priced by its scripts, and totals it (10 x 0,50 at 10 %); its button passes it on to the next.
    ' The documents and the counters they moved (ACU) go back at the test's end.
    <Theory>
    <InlineData("M-CRC", "CRC", "DRC", "CLI", "PRE", "CPC|DPC|PED")>
    <InlineData("M-CFC", "CFC", "DFC", "CLI", "FAC", "")>
    <InlineData("M-CRP", "CRP", "DRP", "PRO", "PRE", "CPP|DPP|PED")>
    <InlineData("M-CPP", "CPP", "DPP", "PRO", "PED", "CAP|DAP|ALB")>
    <InlineData("M-CAP", "CAP", "DAP", "PRO", "ALB", "CFP|DFP|FAC")>
    <InlineData("M-CFP", "CFP", "DFP", "PRO", "FAC", "")>
    Public Sub Pantalla_De_Documento_Graba_Uno_Y_Lo_Pasa_Al_Siguiente(Pantalla As String, Cab As String, Det As String, Tercero As String, Doc As String, Siguiente As String)
        Dim Documentos As New List(Of String)
        Using F As FR_MANT = ScreensTests.Abre(Pantalla), M As New Mensajes_Del_Programa
            Deshacer.Contadores()
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Altas")
            Documentos.Add(Cab & "|" & Det & "|" & Doc & "|" & F.Texto("NUM" & Cab).Text)
            Deshacer.Documento_Hecho(Cab, Det, Doc, "0", F.Texto("NUM" & Cab).Text)
            F.Texto(Tercero & Cab).Text = "2"
            ScreensTests.Paso(F, "Inserta_Linea", F.Gi(Det))
            F.Texto("COD" & Det).Text = "0003" : F.Texto("DES" & Det).Text = "AGUA MINERAL 1,5 L" : F.Texto("CAN" & Det).Text = "10" : F.Texto("PRE" & Det).Text = "0,50"
            ScreensTests.Paso(F, "Graba_Detalle", F.Gi(Det), True, True)
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            If Siguiente <> "" Then
                Documentos.Add(Siguiente & "|" & Pasa_Al_Siguiente(F, Cab, Doc, Split(Documentos(0), "|")(3)))
                Dim S() As String = Documentos(1).Split("|"c)
                Deshacer.Documento_Hecho(S(0), S(1), S(2), "0", S(3))
            End If
            Assert.Empty(M.Textos)
        End Using
        For Each Documento In Documentos
            Dim D() As String = Documento.Split("|"c)
            Dim C As DataRow = Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT " & Tercero & D(0) & ", TOT" & D(0) & ", LIN" & D(1) & ", TOT" & D(1) & " FROM " & D(0) &
                " INNER JOIN " & D(1) & " ON DOC" & D(1) & " = DOC" & D(0) & " AND TIP" & D(1) & " = TIP" & D(0) & " AND " & If(Tercero = "CLI", "CDC", "CDP") & D(1) & " = NUM" & D(0) &
                " WHERE DOC" & D(0) & " = @P1 AND NUM" & D(0) & " = @P2", D(2), D(3)).Tables(0).Rows(0)
            Assert.Equal("2 5,5 1 5", String.Join(" ", C(0), CDbl(C(1)), C(2), CDbl(C(3))))
        Next
    End Sub

    ' A size and colour company (Glo_Tallas, Max_Tallas and the listings' settings as the login sets
    ' them) with an order of the customer: a shirt, 2 of size 1 and 3 of size 2 at 20 (total 100).
    ' The model, the order, the note made from it and the model's stock go at the test's end.
    Private Function Pedido_De_Tallas(Numero As Integer, Cliente As Integer) As FR_MANT
        Dim F As FR_MANT = ScreensTests.Abre("M-CAC")
        Deshacer.Filas("DELETE FROM MODE WHERE CODMODE = 'CAMISA" & Numero & "'")
        Deshacer.Filas("DELETE FROM ARACO WHERE MODARACO = 'CAMISA" & Numero & "'")
        ' The note made from the order: the one whose lines hold the model (the header first, found by them, in one batch).
        Dim Del_Modelo As String = " IN (SELECT TIPDDCTC, SERDDCTC, NUMDDCTC FROM DDCTC WHERE DOCDDCTC = 'ALB' AND MODDDCTC = 'CAMISA" & Numero & "')"
        Deshacer.Filas("DELETE FROM CDCTC WHERE DOCCDCTC = 'ALB' AND (TIPCDCTC, SERCDCTC, NUMCDCTC)" & Del_Modelo & " DELETE FROM DDCTC WHERE DOCDDCTC = 'ALB' AND (TIPDDCTC, SERDDCTC, NUMDDCTC)" & Del_Modelo)
        Deshacer.Filas("DELETE FROM DDCTC WHERE DOCDDCTC = 'PED' AND NUMDDCTC = " & Numero)
        Deshacer.Filas("DELETE FROM CDCTC WHERE DOCCDCTC = 'PED' AND NUMCDCTC = " & Numero)
        Datos.Sql("INSERT INTO MODE (CODMODE, DESMODE, PV1MODE, INVMODE) VALUES ('CAMISA" & Numero & "', 'CAMISA DE ALGODON', 20, 'N')", Comun_Publico.SqlDatos)
        Datos.Sql("INSERT INTO CDCTC (DOCCDCTC, TIPCDCTC, SERCDCTC, NUMCDCTC, CLICDCTC, FECCDCTC, FEECDCTC, ESTCDCTC, FPACDCTC, AGECDCTC, DIECDCTC) " &
                  "VALUES ('PED', '0', '', " & Numero & ", " & Cliente & ", '2026-12-01', '2026-12-02', 'P', 1, 1, 1)", Comun_Publico.SqlDatos)
        Datos.Sql("INSERT INTO DDCTC (DOCDDCTC, TIPDDCTC, SERDDCTC, NUMDDCTC, LINDDCTC, MODDDCTC, COLDDCTC, PREDDCTC, TOTDDCTC, DESDDCTC, " &
                  String.Join(", ", Enumerable.Range(1, 20).Select(Function(T) "C" & T.ToString("00") & "DDCTC, S" & T.ToString("00") & "DDCTC")) & ") " &
                  "VALUES ('PED', '0', '', " & Numero & ", 1, 'CAMISA" & Numero & "', '01', 20, 100, 'CAMISA', 2, 0, 3, 0" & String.Concat(Enumerable.Repeat(", 0, 0", 18)) & ")", Comun_Publico.SqlDatos)
        Comun_Publico.Glo_Tallas = True : Comun_Publico.Max_Tallas = 20
        Comun_Publico.Carga_Lis()
        Return F
    End Function

    ' The delivery note of the customer made from the order (the one with the model): its size line
    ' and total (100 + 21 %), and the order left served (X).
    Private Shared Sub Albaran_De_Tallas_Del_Pedido(Numero As Integer, Cliente As Integer)
        Comun_Publico.Glo_Tallas = False
        Assert.Equal("121", CStr(CDbl(Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT TOTCDCTC FROM CDCTC WHERE DOCCDCTC = 'ALB' AND CLICDCTC = @P1 " &
            "AND (TIPCDCTC, SERCDCTC, NUMCDCTC) IN (SELECT TIPDDCTC, SERDDCTC, NUMDDCTC FROM DDCTC WHERE DOCDDCTC = 'ALB' AND MODDDCTC = @P2)", Cliente, "CAMISA" & Numero).Tables(0).Rows(0)(0))))
        Assert.Equal("CAMISA" & Numero & " 2 3", String.Join(" ", Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT MODDDCTC, C01DDCTC, C02DDCTC FROM DDCTC INNER JOIN CDCTC ON " &
            "DOCDDCTC = DOCCDCTC AND TIPDDCTC = TIPCDCTC AND SERDDCTC = SERCDCTC AND NUMDDCTC = NUMCDCTC WHERE DOCCDCTC = 'ALB' AND CLICDCTC = @P1 AND MODDDCTC = @P2", Cliente, "CAMISA" & Numero).Tables(0).Rows(0).ItemArray.Select(Function(V) Trim(CStr(V)))))
        Assert.Equal("X", CStr(Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT ESTCDCTC FROM CDCTC WHERE DOCCDCTC = 'PED' AND NUMCDCTC = @P1", Numero).Tables(0).Rows(0)(0)))
    End Sub

    ' On a size and colour company FUN-ENLACE-C-A passes the order on to a delivery note through
    ' the size and colour link (Enlace_Doc_Sel_Tyc, Enlace_Doc_Tyc).
    <Fact>
    Public Sub Pedido_De_Tallas_Pasa_A_Albaran()
        Using F As FR_MANT = Pedido_De_Tallas(7, 2), M As New Mensajes_Del_Programa
            F.Procesa_Funcion("(FUN-ENLACE-C-A=CPC|PED|0|CAC|ALB|0|7|7||||||||||||||E||||N||!HOY|0|0|0|A|0||)")
            Albaran_De_Tallas_Del_Pedido(7, 2)
            Assert.Equal("Proceso finalizado", String.Join(" ## ", M.Textos))
        End Using
    End Sub

    ' ENL-SRETXT at N leaves the order's SR: out of the note's reference line; its NR: stays.
    <Fact>
    Public Sub Enlace_De_Tallas_Sin_Sre_Deja_El_Nre()
        Using F As FR_MANT = Pedido_De_Tallas(9, 2), M As New Mensajes_Del_Programa
            Comun_Publico.Sql_Valores("", "UPDATE CDCTC SET NRECDCTC = 'PEDIDO9', SRECDCTC = 'OBRA9' WHERE DOCCDCTC = 'PED' AND NUMCDCTC = 9")
            Comun_Publico.Par_Tab.Columns.Add("ENL-SRETXT").Caption = "N"
            F.Procesa_Funcion("(FUN-ENLACE-C-A=CPC|PED|0|CAC|ALB|0|9|9||||||||||||||E||||N||!HOY|0|0|0|A|0||)")
            Dim Linea As String = CStr(Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT DESDDCTC FROM DDCTC WHERE DOCDDCTC = 'ALB' AND MODDDCTC = '-' AND " &
                "(TIPDDCTC, SERDDCTC, NUMDDCTC) IN (SELECT TIPDDCTC, SERDDCTC, NUMDDCTC FROM DDCTC WHERE DOCDDCTC = 'ALB' AND MODDDCTC = 'CAMISA9')").Tables(0).Rows(0)(0))
            Assert.Contains("NR:PEDIDO9", Linea)
            Assert.DoesNotContain("SR:", Linea)
        End Using
    End Sub

    ' A partial link (line 1, 1 unit) to a note number that does not exist stops with its warning.
    <Fact>
    Public Sub Enlace_Parcial_De_Tallas_A_Albaran_Que_No_Existe_Avisa()
        Using F As FR_MANT = Pedido_De_Tallas(10, 2), M As New Mensajes_Del_Programa
            F.Procesa_Funcion("(FUN-ENLACE-C-A=CPC|PED|0|CAC|ALB|0|10|10||||||||||||||E||||N||!HOY|1|1|9999999|A|0||)")
            Assert.Equal("AVISO: Documento destino no encontrado. No se puede realizar el enlace parcial.", String.Join(" ## ", M.Textos))
        End Using
    End Sub

    ' The user closes each print screen that a job opens (Abierta: one was opened).
    Private Class Impresion_Cerrada
        Implements IDisposable
        Public Abierta As Boolean
        Private WithEvents Reloj As New System.Windows.Forms.Timer With {.Interval = 100}

        Public Sub New()
            Reloj.Start()
        End Sub

        Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
            For Each F In System.Windows.Forms.Application.OpenForms.OfType(Of FR_IMPRIMIR)().ToList()
                Abierta = True : F.Close()
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Reloj.Dispose()
        End Sub
    End Class

    ' FUN-GENALB-TYC serves what the customers' size and colour orders have pending (the models
    ' kept without stock) in delivery notes, and offers them to print.
    <Fact>
    Public Sub Pedidos_De_Tallas_Pendientes_Pasan_A_Albaranes()
        Using F As FR_MANT = Pedido_De_Tallas(8, 3), M As New Mensajes_Del_Programa, I As New Impresion_Cerrada
            F.Procesa_Funcion("(FUN-GENALB-TYC=3|3|0|9999|01/01/2000|31/12/2099||ZZZZZZZZZZ||||M)")
            Albaran_De_Tallas_Del_Pedido(8, 3)
            Assert.True(I.Abierta)
            Assert.Equal("Se ha generado 1 líneas de albarán", String.Join(" ## ", M.Textos))
        End Using
    End Sub

    ' An open delivery note of the customer for the same model is no order: only the order's line is served.
    <Fact>
    Public Sub Albaran_Abierto_No_Se_Sirve_Como_Pedido()
        Using F As FR_MANT = Pedido_De_Tallas(11, 3), M As New Mensajes_Del_Programa, I As New Impresion_Cerrada
            Deshacer.Filas("DELETE FROM DDCTC WHERE DOCDDCTC = 'ALB' AND NUMDDCTC = 990111; DELETE FROM CDCTC WHERE DOCCDCTC = 'ALB' AND NUMCDCTC = 990111",
                           "INSERT INTO CDCTC (DOCCDCTC, TIPCDCTC, SERCDCTC, NUMCDCTC, CLICDCTC, FECCDCTC, FEECDCTC, ESTCDCTC, FPACDCTC, AGECDCTC, DIECDCTC) VALUES ('ALB', '0', '', 990111, 3, '2026-12-01', '2026-12-02', 'P', 1, 1, 1)",
                           "INSERT INTO DDCTC (DOCDDCTC, TIPDDCTC, SERDDCTC, NUMDDCTC, LINDDCTC, MODDDCTC, COLDDCTC, C01DDCTC, S01DDCTC) VALUES ('ALB', '0', '', 990111, 1, 'CAMISA11', '01', 1, 0)")
            F.Procesa_Funcion("(FUN-GENALB-TYC=3|3|0|9999|01/01/2000|31/12/2099||ZZZZZZZZZZ||||M)")
            Assert.Equal("Se ha generado 1 líneas de albarán", String.Join(" ## ", M.Textos))
        End Using
    End Sub

    ' With agent 1 given, an order of the customer for the same model under agent 2 is not served.
    <Fact>
    Public Sub Pedido_De_Otro_Agente_No_Se_Sirve()
        Using F As FR_MANT = Pedido_De_Tallas(12, 3), M As New Mensajes_Del_Programa, I As New Impresion_Cerrada
            Deshacer.Filas("DELETE FROM DDCTC WHERE DOCDDCTC = 'PED' AND NUMDDCTC = 990112; DELETE FROM CDCTC WHERE DOCCDCTC = 'PED' AND NUMCDCTC = 990112",
                           "INSERT INTO CDCTC (DOCCDCTC, TIPCDCTC, SERCDCTC, NUMCDCTC, CLICDCTC, FECCDCTC, FEECDCTC, ESTCDCTC, FPACDCTC, AGECDCTC, DIECDCTC) VALUES ('PED', '0', '', 990112, 3, '2026-12-01', '2026-12-02', 'P', 1, 2, 1)",
                           "INSERT INTO DDCTC (DOCDDCTC, TIPDDCTC, SERDDCTC, NUMDDCTC, LINDDCTC, MODDDCTC, COLDDCTC, C01DDCTC, S01DDCTC) VALUES ('PED', '0', '', 990112, 1, 'CAMISA12', '01', 1, 0)")
            F.Procesa_Funcion("(FUN-GENALB-TYC=3|3|0|9999|01/01/2000|31/12/2099||ZZZZZZZZZZ||1||M)")
            Assert.Equal("Se ha generado 1 líneas de albarán", String.Join(" ## ", M.Textos))
        End Using
    End Sub

    ' A link with printing (S) offers the documents it made to print (Imprime_doc_Enlace): a note
    ' of customer 2 becomes an invoice of the customer.
    <Fact>
    Public Sub Enlace_Con_Impresion_Ofrece_Imprimir_Lo_Creado()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa, I As New Impresion_Cerrada
            Deshacer.Contadores()
            Deshacer.Documento_Hecho("CAC", "DAC", "ALB", "0", 990101, True)
            Comun_Publico.Sql_Valores("", "INSERT INTO CAC (DOCCAC, TIPCAC, NUMCAC, CLICAC, FECCAC, ESTCAC, FPACAC, AGECAC, DIECAC) VALUES ('ALB', '0', 990101, 2, @P1, 'P', 1, 1, 1)", Date.Today)
            Comun_Publico.Sql_Valores("", "INSERT INTO DAC (DOCDAC, TIPDAC, CDCDAC, LINDAC, CODDAC, DESDAC, CANDAC, PREDAC, TOTDAC) VALUES ('ALB', '0', 990101, 1, '0003', 'AGUA MINERAL 1,5 L', 2, 0.65, 1.30)")
            Dim Factura As String = F.Procesa_Funcion("(FUN-ENLACE-C-A=CAC|ALB|0|CFC|FAC|0|990101|990101||||||||||||||E||||S||!HOY|0|0|0|A|0||)")
            Deshacer.Documento_Hecho("CFC", "DFC", "FAC", "0", Factura)
            Assert.True(I.Abierta)
            Assert.Equal("2", CStr(Comun_Publico.Sel_Valores(Comun_Publico.SqlDatos, "SELECT CLICFC FROM CFC WHERE DOCCFC = 'FAC' AND NUMCFC = @P1", Factura).Tables(0).Rows(0)(0)))
            Assert.Empty(M.Textos)
        End Using
    End Sub

End Class
