Imports System.Windows.Forms
Imports Prinerex

' A company with the program's own constraints in force (Version8.Crea_Restricciones, as the first
' login of a new company and each database check lay them): RESTRIC, loaded anew from db/empresa.sql
' for the class (EsquemaTests.Carga_Base) and dropped at its end. The
' screens are opened and driven as DocumentosTests and TpvTests drive them, on that company.
Public Class RestriccionesTests
    Implements IClassFixture(Of RestriccionesTests.Empresa_Restringida), IDisposable

    Public Class Empresa_Restringida
        Implements IDisposable

        Public Sub New()
            EsquemaTests.Carga_Base("RESTRIC")
            Environment.SetEnvironmentVariable("PRINEREX_EMPRESA", "SQLSERVER|127.0.0.1,1433|RESTRIC|sa|clave")
            Conecta_Empresa()
            Comun_Publico.Get_Par(True)
            Version8.Crea_Restricciones()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Environment.SetEnvironmentVariable("PRINEREX_EMPRESA", Nothing)
            Comun_Publico.Sql_Valores(Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433||sa|clave", ""), "DROP DATABASE RESTRIC")
        End Sub
    End Class

    Public Sub New()
        ScreensTests.Iniciado = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Deshacer.Dispose()
        ScreensTests.Iniciado = False
        Comun_Publico.Avisa_Error = False
    End Sub

    ' The rows a test made and the counters it moved, put back at its end.
    Private ReadOnly Deshacer As New Deshacer

    ' The screen, opened as ScreensTests opens it, on the company RESTRIC, the SQL errors shown to
    ' the user as Main leaves them (Avisa_Error).
    Private Function Abre(Pantalla As String) As FR_MANT
        Dim F As FR_MANT = ScreensTests.Abre(Pantalla)
        Conecta_Empresa()
        Comun_Publico.Get_Par(True)
        Comun_Publico.Avisa_Error = True
        Deshacer.Contadores()
        Return F
    End Function

    ' The note is saved (HER-GRA) with its two lines and its totals, and nothing is said to the user:
    ' bases 2,40 at 4 % and 1,95 at 10 %, 4,35 + 0,10 + 0,20.
    <Fact>
    Public Sub Albaran_Nuevo_Se_Graba_Con_Sus_Lineas()
        Using F As FR_MANT = Abre("M-CAC"), M As New Mensajes_Del_Programa
            Dim Numero As String = Albaran_Nuevo(F, Deshacer, "2", "0001|MANZANA GOLDEN KG|2|1,20", "0003|AGUA MINERAL 1,5 L|3|0,65")
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            Assert.Empty(M.Textos)
            Dim C As DataRow = Comun_Publico.Sel_Valores("", "SELECT CLICAC, BAICAC, IIVCAC, TOTCAC FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = @P1", Numero).Tables(0).Rows(0)
            Assert.Equal("2 4,35 0,3 4,65", String.Join(" ", C(0), CDbl(C(1)), CDbl(C(2)), CDbl(C(3))))
            Dim L As DataTable = Comun_Publico.Sel_Valores("", "SELECT LINDAC, CODDAC, TOTDAC FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = @P1 ORDER BY LINDAC", Numero).Tables(0)
            Assert.Equal("1 0001 2,4|2 0003 1,95", String.Join("|", L.Rows.Cast(Of DataRow).Select(Function(R) String.Join(" ", R(0), Trim(R(1)), CDbl(R(2))))))
        End Using
    End Sub

    ' The new note cancelled (HER-CAN) after its two lines leaves neither its header nor a line.
    <Fact>
    Public Sub Albaran_Nuevo_Cancelado_No_Deja_Filas()
        Using F As FR_MANT = Abre("M-CAC"), M As New Mensajes_Del_Programa
            Dim Numero As String = Albaran_Nuevo(F, Deshacer, "2", "0001|MANZANA GOLDEN KG|2|1,20", "0003|AGUA MINERAL 1,5 L|3|0,65")
            ScreensTests.Paso(F, "Cancelar")
            Assert.Empty(M.Textos)
            Assert.Equal("0 0", String.Join(" ", Comun_Publico.Sel_Valores("", "SELECT (SELECT COUNT(*) FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = @P1), " &
                "(SELECT COUNT(*) FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = @P1)", Numero).Tables(0).Rows(0).ItemArray))
        End Using
    End Sub

    ' A sale on TPV-TAC (the water of family 2, then Cobrar) is saved: the ticket's line, its total
    ' and its collection.
    <Fact>
    Public Sub Venta_Tactil_Se_Graba()
        Dim Ticket As String = ""
        Using M As New Mensajes_Del_Programa, F As FR_MANT = Abre("TPV-TAC")
            Try
                File.Copy(Path.Combine(ScreensTests.Raiz(), "install", "BpcBot01.png"), Path.Combine(Comun_Publico.WsofysPath, "BpcBot01.png"), True)
                ScreensTests.Paso(F, "Mk_Normal")
                ScreensTests.Paso(F, "Mk_Enabled", True)
                ScreensTests.Paso(F, "Scr_Init", True, False)
                ScreensTests.Paso(F, "TpvTac_Inicio")
                ScreensTests.Paso(F, "PictureBox_Click", F.Controls.Find("FAM02", True).OfType(Of PictureBox).First(), EventArgs.Empty)
                ScreensTests.Paso(F, "PictureBox_Click", F.Controls.Find("ART00000020101", True).OfType(Of PictureBox).First(), EventArgs.Empty)
                Ticket = F.TextoText("NUMCAC")
                F.Procesa_Funcion(F.Boton("IMPYCOB").Acc)
                Assert.Empty(M.Textos)
                Assert.Equal("0003 0,65 0,65 0,65", String.Join(" ", Comun_Publico.Sel_Valores("", "SELECT CODDAC, TOTDAC, TOTCAC, IMPCOB FROM DAC, CAC, COB WHERE DOCDAC = 'TIC' AND CDCDAC = @P1 " &
                    "AND DOCCAC = 'TIC' AND NUMCAC = CDCDAC AND DOCCOB = 'TIC' AND CDCCOB = CDCDAC", Ticket).Tables(0).Rows(0).ItemArray.Select(Function(V) Trim(CStr(If(TypeOf V Is Decimal, CDbl(V), V))))))
            Finally
                For Each Tabla In {"COB WHERE DOCCOB = 'TIC' AND CDCCOB", "DAC WHERE DOCDAC = 'TIC' AND CDCDAC", "CAC WHERE DOCCAC = 'TIC' AND NUMCAC"}
                    Comun_Publico.Sql_Valores("", "DELETE FROM " & Tabla & " = @P1", Comun_Publico.Valor(Ticket))
                Next
            End Try
        End Using
    End Sub

    ' A line added to a note of one line that another station deleted meanwhile is refused by
    ' FK_DAC_CAC, with the program's own message for it. The note has no address (DIECAC NULL), which
    ' its constraints let pass.
    <Fact>
    Public Sub Linea_De_Un_Albaran_Que_No_Existe_Tiene_Su_Mensaje()
        Using F As FR_MANT = Abre("M-CAC"), M As New Mensajes_Del_Programa
            Dim Borra() As String = {"DELETE FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = 990501", "DELETE FROM CAC WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = 990501"}
            Deshacer.Documento_Hecho("CAC", "DAC", "ALB", "0", 990501, True)
            Comun_Publico.Sql_Valores("", "INSERT INTO CAC (DOCCAC, TIPCAC, NUMCAC, CLICAC, FECCAC, ESTCAC, FPACAC, AGECAC, DIECAC) VALUES ('ALB', '0', 990501, 2, @P1, 'P', 1, 1, NULL)", Date.Today)
            Comun_Publico.Sql_Valores("", "INSERT INTO DAC (DOCDAC, TIPDAC, CDCDAC, LINDAC, CODDAC, DESDAC, CANDAC, PREDAC, TOTDAC, ALMDAC) VALUES ('ALB', '0', 990501, 1, '0003', 'AGUA MINERAL 1,5 L', 2, 0.65, 1.30, 1)")
            ScreensTests.Paso(F, "Selecciona", False, "DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = 990501", "", "", "")
            F.Tab.SelectedIndex = 1
            ScreensTests.Paso(F, "Modifica")
            For Each Orden In Borra
                Comun_Publico.Sql_Valores("", Orden)
            Next
            F.Procesa_Funcion("(FUN-AÑADELINEA=DAC)")
            F.Texto("CODDAC").Text = "0004" : F.Texto("DESDAC").Text = "ZUMO DE NARANJA 1 L" : F.Texto("CANDAC").Text = "1" : F.Texto("PREDAC").Text = "1,95"
            ScreensTests.Paso(F, "Graba_Detalle", F.Gi("DAC"), True, True)
            Assert.Contains(M.Textos, Function(T) T.Contains("SE INTENTA INSERTAR UNA LÍNEA DE UN ALBARÁN QUE NO EXISTE"))
        End Using
    End Sub

    ' A supplier made on M-PRO (which has no agent field) is saved, with its address 1 (DIP, TR_PRO_INS).
    <Fact>
    Public Sub Proveedor_Nuevo_Se_Graba()
        Using F As FR_MANT = Abre("M-PRO"), M As New Mensajes_Del_Programa
            Deshacer.Filas("DELETE FROM DIP WHERE PRODIP = 990731; DELETE FROM PRO WHERE CODPRO = 990731")
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Altas")
            F.Texto("CODPRO").Text = "990731" : F.Texto("NOMPRO").Text = "PROVEEDOR NUEVO" : F.Texto("DIRPRO").Text = "CALLE MAYOR, 1"
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            Assert.Empty(M.Textos)
            Assert.Equal("CALLE MAYOR, 1", Trim(Comun_Publico.Sel_Valores("", "SELECT DIEDIP FROM DIP WHERE PRODIP = 990731 AND CODDIP = 1").Tables(0).Rows(0)(0)))
        End Using
    End Sub

    ' A customer's address changed on M-CLI reaches its address 1 (DIE, TR_CLI_UPD), the one its new
    ' documents point at.
    <Fact>
    Public Sub Direccion_Cambiada_Del_Cliente_Llega_A_Su_Direccion_1()
        Using F As FR_MANT = Abre("M-CLI"), M As New Mensajes_Del_Programa
            Deshacer.Filas("DELETE FROM DIE WHERE CLIDIE = 990741; DELETE FROM CLI WHERE CODCLI = 990741")
            Comun_Publico.Sql_Valores("", "INSERT INTO CLI (CODCLI, NOMCLI, DIRCLI, FPACLI) VALUES (990741, 'CLIENTE QUE SE MUDA', 'CALLE VIEJA, 1', 1)")
            ScreensTests.Paso(F, "Selecciona", False, "CODCLI = 990741", "", "", "")
            ScreensTests.Paso(F, "Modifica")
            F.Texto("DIRCLI").Text = "CALLE NUEVA, 2"
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            Assert.Empty(M.Textos)
            Assert.Equal("CALLE NUEVA, 2", Trim(Comun_Publico.Sel_Valores("", "SELECT DIEDIE FROM DIE WHERE CLIDIE = 990741 AND CODDIE = 1").Tables(0).Rows(0)(0)))
        End Using
    End Sub

    ' A ticket's receipt written by FUN-NEWCAR-TPV is pending (P) with the customer's agent, and then
    ' paid on M-CO1: its amount typed and CONFIRMAR (a collection, which the trigger carries to it).
    <Fact>
    Public Sub Recibo_De_Un_Ticket_Se_Escribe_Y_Se_Cobra()
        Using F As FR_MANT = Abre("M-CO1"), M As New Mensajes_Del_Programa
            Deshacer.Filas("DELETE FROM CO1 WHERE CDCCO1 = 990751; DELETE FROM COB WHERE CDCCOB = 990751; DELETE FROM CAR WHERE CDCCAR = 990751")
            F.Procesa_Funcion("(FUN-NEWCAR-TPV=TIC|0|990751|2|" & Format(Today, "dd/MM/yyyy") & "|1|" & Format(Today, "dd/MM/yyyy") & "|12|0|)")
            F.Texto("ACUMULA").Text = "CLICAR = 2 AND ESTCAR < 'X' AND CDCCAR = 990751"
            F.Procesa_Acciones(F.Boton("COBROS").Acc)
            ScreensTests.Paso(F, "Edita_linea", F.Gi("CO1"))
            F.Texto("IMPCO1").Text = "12"
            F.Boton("CONFIRMAR").Enabled = True ' the licence gate leaves it off
            ScreensTests.Paso(F, "Boton_Click", F.Boton("CONFIRMAR"), EventArgs.Empty)
            Assert.Empty(M.Textos)
            Assert.Equal("1 12 X", String.Join(" ", Comun_Publico.Sel_Valores("", "SELECT AGECAR, PAGCAR, ESTCAR FROM CAR WHERE CDCCAR = 990751").Tables(0).Rows(0).ItemArray.Select(Function(V) Trim(CStr(If(TypeOf V Is Decimal, CDbl(V), V))))))
        End Using
    End Sub

    ' An article made on M-ART (with no stock row, ARA) is sold on a new note of M-CAC: the note is
    ' saved with its line and nothing is said to the user.
    <Fact>
    Public Sub Albaran_De_Un_Articulo_Nuevo_Se_Graba()
        Using A As FR_MANT = Abre("M-ART")
            Deshacer.Filas("DELETE FROM ARA WHERE ARTARA = '990761'; DELETE FROM ART WHERE CODART = '990761'")
            ScreensTests.Paso(A, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(A, "Altas")
            A.Texto("CODART").Text = "990761" : A.Texto("DESART").Text = "QUESO DE PRUEBA" : A.Texto("IVAART").Text = "2"
            Assert.True(ScreensTests.Paso(A, "Graba_Datos", ""))
        End Using
        Using F As FR_MANT = Abre("M-CAC"), M As New Mensajes_Del_Programa
            Dim Numero As String = Albaran_Nuevo(F, Deshacer, "2", "990761|QUESO DE PRUEBA|1|4,50")
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            Assert.Empty(M.Textos)
            Assert.Equal("990761 4,5", String.Join(" ", Comun_Publico.Sel_Valores("", "SELECT CODDAC, TOTDAC FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = @P1", Numero).Tables(0).Rows(0).ItemArray.Select(Function(V) Trim(CStr(If(TypeOf V Is Decimal, CDbl(V), V))))))
        End Using
    End Sub

    ' An order line by weight on U-PED-PES in its automatic mode, as its timer runs it, with a fixed
    ' lot that has no stock row (ARA): the line takes the scale's weight less the tare and the lot.
    <Fact>
    Public Sub Linea_De_Pedido_Pesada_Con_Un_Lote_Nuevo()
        File.WriteAllText(Path.Combine(Environment.GetEnvironmentVariable("PRINEREX_SERVIDORES"), "bascula", "PESO.TXT"), "1.250")
        Using M As New Mensajes_Del_Programa
            Dim F As FR_MANT = Abre("U-PED-PES")
            Deshacer.Filas("DELETE FROM DPC WHERE DOCDPC = 'PED' AND CDCDPC = 990771; DELETE FROM CPC WHERE DOCCPC = 'PED' AND NUMCPC = 990771")
            Comun_Publico.Sql_Valores("", "INSERT INTO CPC (DOCCPC, TIPCPC, NUMCPC, CLICPC, FECCPC, ESTCPC, FPACPC) VALUES ('PED', '0', 990771, 1, @P1, 'P', 1)", Date.Today)
            Comun_Publico.Sql_Valores("", "INSERT INTO DPC (DOCDPC, TIPDPC, CDCDPC, LINDPC, CODDPC, DESDPC, KOUDPC, CANDPC, PREDPC) VALUES ('PED', '0', 990771, 1, '0001', 'MANZANA GOLDEN KG', 'K', 1, 2.1)")
            ' The weighing scale of the parameters, as Empresa_Ok takes it.
            Comun_Publico.ParPesaje = Comun_Publico.Par("PESAJE") : Comun_Publico.ParPesajecom = ""
            Comun_Publico.ParPesajeTcpIp = Comun_Publico.Par("PESAJEPAR") : Comun_Publico.ParPesajePuerto = Comun_Publico.Par("PESAJECOM")
            Comun_Publico.DsTAR = New DataSet : Comun_Publico.DsTAR.Tables.Add()
            Try
                F.Actualiza_Grid(F.Gi("DPCPEN"), False, "", False)
                F.Texto("AUTOMATICO").Text = "S" : F.Texto("TARA").Text = "0,250" : F.Texto("LOTEFIJO").Text = "L990771"
                Reloj(F)
            Finally
                Cierra_Pantalla(F)
            End Try
            Assert.Empty(M.Textos)
        End Using
        Assert.Equal("1 L990771", String.Join(" ", Comun_Publico.Sel_Valores("", "SELECT PESDPC, LOTDPC FROM DPC WHERE DOCDPC = 'PED' AND CDCDPC = 990771").Tables(0).Rows(0).ItemArray.Select(Function(V) Trim(CStr(If(TypeOf V Is Decimal, CDbl(V), V))))))
    End Sub

    ' On a size and colour company (Glo_Tallas, Max_Tallas and the listings' settings as the login sets
    ' them) an order of customer 2 written with no address (DIECDCTC left to the database), of two lines
    ' of a shirt at 20 (colour 01: 2 of size 1 and 3 of size 2; colour 02: 1 of size 1), passes to a note
    ' (FUN-ENLACE-C-A): the note is saved with its reference line (model "-") and the order's two, and
    ' the order is served (X).
    <Fact>
    Public Sub Pedido_De_Tallas_Sin_Direccion_Pasa_A_Albaran()
        Using F As FR_MANT = Abre("M-CAC"), M As New Mensajes_Del_Programa
            Deshacer.Filas("DELETE FROM DDCTC WHERE DOCDDCTC = 'PED' AND NUMDDCTC = 990781; DELETE FROM CDCTC WHERE DOCCDCTC = 'PED' AND NUMCDCTC = 990781; DELETE FROM MODE WHERE CODMODE = 'CAMISA990781'")
            Comun_Publico.Sql_Valores("", "INSERT INTO MODE (CODMODE, DESMODE, PV1MODE, INVMODE) VALUES ('CAMISA990781', 'CAMISA DE ALGODON', 20, 'N')")
            Comun_Publico.Sql_Valores("", "INSERT INTO CDCTC (DOCCDCTC, TIPCDCTC, SERCDCTC, NUMCDCTC, CLICDCTC, FECCDCTC, FEECDCTC, ESTCDCTC, FPACDCTC, AGECDCTC) " &
                                      "VALUES ('PED', '0', '000', 990781, 2, @P1, @P1, 'P', 1, 1)", Date.Today)
            For Each Linea In {"1, '01', 100, 2, 3", "2, '02', 20, 1, 0"}
                Comun_Publico.Sql_Valores("", "INSERT INTO DDCTC (DOCDDCTC, TIPDDCTC, SERDDCTC, NUMDDCTC, LINDDCTC, COLDDCTC, TOTDDCTC, C01DDCTC, C02DDCTC, MODDDCTC, PREDDCTC, DESDDCTC, ALMDDCTC, " &
                    String.Join(", ", Enumerable.Range(3, 18).Select(Function(T) "C" & T.ToString("00") & "DDCTC").Concat(Enumerable.Range(1, 20).Select(Function(T) "S" & T.ToString("00") & "DDCTC"))) &
                    ") VALUES ('PED', '0', '000', 990781, " & Linea & ", 'CAMISA990781', 20, 'CAMISA', 1" & String.Concat(Enumerable.Repeat(", 0", 38)) & ")")
            Next
            Comun_Publico.Glo_Tallas = True : Comun_Publico.Max_Tallas = 20
            Comun_Publico.Carga_Lis()
            Try
                F.Procesa_Funcion("(FUN-ENLACE-C-A=CPC|PED|0|CAC|ALB|0|990781|990781||||||||||||||E||||N||!HOY|0|0|0|A|0||)")
            Finally
                Comun_Publico.Glo_Tallas = False
            End Try
            Dim Nota As DataRow = Comun_Publico.Sel_Valores("", "SELECT TIPDDCTC, SERDDCTC, NUMDDCTC FROM DDCTC WHERE DOCDDCTC = 'ALB' AND MODDDCTC = 'CAMISA990781'").Tables(0).Rows(0)
            For Each Orden As String In {"DELETE FROM CDCTC WHERE DOCCDCTC = 'ALB' AND TIPCDCTC = @P1 AND SERCDCTC = @P2 AND NUMCDCTC = @P3",
                                         "DELETE FROM DDCTC WHERE DOCDDCTC = 'ALB' AND TIPDDCTC = @P1 AND SERDDCTC = @P2 AND NUMDDCTC = @P3"}
                Deshacer.Al_Final(Orden, Nota.ItemArray)
            Next
            Assert.Equal("Proceso finalizado", String.Join(" ## ", M.Textos))
            Assert.Equal("- 0 0|CAMISA990781 2 3|CAMISA990781 1 0", String.Join("|", Comun_Publico.Sel_Valores("", "SELECT MODDDCTC, C01DDCTC, C02DDCTC FROM DDCTC WHERE DOCDDCTC = 'ALB' AND TIPDDCTC = @P1 " &
                "AND SERDDCTC = @P2 AND NUMDDCTC = @P3 ORDER BY LINDDCTC", Nota.ItemArray).Tables(0).Rows.Cast(Of DataRow).Select(Function(R) String.Join(" ", Trim(R(0)), Val(CStr(R(1))), Val(CStr(R(2)))))))
            Assert.Equal("X", CStr(Comun_Publico.Sel_Valores("", "SELECT ESTCDCTC FROM CDCTC WHERE DOCCDCTC = 'PED' AND NUMCDCTC = 990781").Tables(0).Rows(0)(0)))
        End Using
    End Sub

End Class
