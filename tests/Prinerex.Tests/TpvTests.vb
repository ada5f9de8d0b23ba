Imports System.Windows.Forms
Imports Prinerex

' The touch point of sale TPV-TAC as the shipped databases define it, with the Dibal PC scale of
' stubs/PointOfService weighing (BALPC DIBAL). Past the licence gate the test takes the load's steps
' (Scr_Init reads the lists, TpvTac_Inicio builds the touch buttons) and then touches the pictures
' a user touches. Needs the services of scripts/services.sh.
Public Class TpvTests
    Implements IDisposable

    ' Each test starts with the configuration loaded anew (its parameters among it) and leaves it to
    ' be loaded anew, with no keypad open.
    Public Sub New()
        ScreensTests.Iniciado = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ScreensTests.Iniciado = False
        Comun_Publico.Glo_PantaTacTec = 0
    End Sub

    ' The till with the Dibal scale reading Peso (the devices' stand-in), started as the screen starts it.
    Private Shared Sub Con_Balanza(F As FR_MANT, Peso As String)
        File.Copy(Path.Combine(ScreensTests.Raiz(), "install", "BpcBot01.png"), Path.Combine(Comun_Publico.WsofysPath, "BpcBot01.png"), True)
        Environment.SetEnvironmentVariable("PRINEREX_POS_DISPOSITIVOS", "DIBAL SCALE")
        Environment.SetEnvironmentVariable("PRINEREX_POS_PESO", Peso)
        Comun_Publico.Par_Tab.Columns.Add("BALPC").Caption = "DIBAL"
        Dibal.DibalPc_Conectar()
        ScreensTests.Paso(F, "Mk_Normal")
        ScreensTests.Paso(F, "Mk_Enabled", True)
        ScreensTests.Paso(F, "Scr_Init", True, False)
        ScreensTests.Paso(F, "TpvTac_Inicio")
    End Sub

    Private Shared Sub Sin_Balanza()
        Dibal.Dibal_Cierra_Dispositivos()
        Environment.SetEnvironmentVariable("PRINEREX_POS_DISPOSITIVOS", Nothing)
        Environment.SetEnvironmentVariable("PRINEREX_POS_PESO", Nothing)
    End Sub

    Private Shared Sub Toca(F As FR_MANT, Boton As String)
        ScreensTests.Paso(F, "PictureBox_Click", F.Controls.Find(Boton, True).OfType(Of PictureBox).First(), EventArgs.Empty)
    End Sub

    ' A ticket of apples weighed on the scale (1,5 kg at 2,10) and a bottle of water (1 at 0,65): the
    ' first line opens the ticket, each line goes to DAC and the total to CAC; Cobrar writes the
    ' collection and leaves the TPV empty.
    ' The article "-" (the scales') has no button: family 1 starts with the apples. The ticket takes
    ' the customer's address (DIXCLI of customer 1, 2 here). The ticket goes at the end, and the
    ' counter it took from (ACU 2) and the customer's address back to where they were.
    <Fact>
    Public Sub Venta_Tactil_Con_Un_Articulo_Pesado()
        Dim Ticket As String = ""
        Using Mensajes As New Mensajes_Del_Programa, F As FR_MANT = ScreensTests.Abre("TPV-TAC"), Deshacer As New Deshacer
            Deshacer.Contadores()
            Dim Direccion As Object = Comun_Publico.Sel_Valores("", "SELECT DIXCLI FROM CLI WHERE CODCLI = 1").Tables(0).Rows(0)(0)
            Try
                Comun_Publico.Sql_Valores("", "UPDATE CLI SET DIXCLI = 2 WHERE CODCLI = 1")
                Con_Balanza(F, "1.500")

                Toca(F, "FAM01")
                Assert.False(F.Controls.Find("ART00000020101", True).OfType(Of PictureBox).First().Visible)
                Toca(F, "ART00000010101")
                Toca(F, "FAM02")
                Toca(F, "ART00000020101")
                Ticket = F.TextoText("NUMCAC")
                Assert.Equal("3,80", F.TextoText("TOTCAC"))

                F.Procesa_Funcion(F.Boton("IMPYCOB").Acc)
                Assert.Equal("", F.TextoText("NUMCAC"))
                Dim Lineas As DataTable = Comun_Publico.Sel_Valores("", "SELECT CODDAC, CANDAC, PESDAC, TOTDAC FROM DAC WHERE DOCDAC = 'TIC' AND CDCDAC = @P1 ORDER BY LINDAC", Ticket).Tables(0)
                Assert.Equal({"0001|0|1,5|3,15", "0003|1|0|0,65"}, Lineas.Rows.Cast(Of DataRow).Select(Function(L) Trim(L(0)) & "|" & CDbl(L(1)) & "|" & CDbl(L(2)) & "|" & CDbl(L(3))).ToArray())
                Assert.Equal(3.8, CDbl(Comun_Publico.Sel_Valores("", "SELECT TOTCAC FROM CAC WHERE DOCCAC = 'TIC' AND NUMCAC = @P1", Ticket).Tables(0).Rows(0)(0)))
                Assert.Equal(2, CInt(Comun_Publico.Sel_Valores("", "SELECT DIECAC FROM CAC WHERE DOCCAC = 'TIC' AND NUMCAC = @P1", Ticket).Tables(0).Rows(0)(0)))
                Assert.Equal(3.8, CDbl(Comun_Publico.Sel_Valores("", "SELECT IMPCOB FROM COB WHERE DOCCOB = 'TIC' AND CDCCOB = @P1", Ticket).Tables(0).Rows(0)(0)))
            Finally
                Sin_Balanza()
                For Each Tabla In {"DAC WHERE DOCDAC = 'TIC' AND CDCDAC", "CAC WHERE DOCCAC = 'TIC' AND NUMCAC", "COB WHERE DOCCOB = 'TIC' AND CDCCOB"}
                    Comun_Publico.Sql_Valores("", "DELETE FROM " & Tabla & " = @P1", Comun_Publico.Valor(Ticket))
                Next
                Comun_Publico.Sql_Valores("", "UPDATE CLI SET DIXCLI = @P1 WHERE CODCLI = 1", Direccion)
            End Try
        End Using
    End Sub

    ' An article made on M-ART as sold by weight (K typed in KOUART, family 3 after the detergent)
    ' is weighed on TPV-TAC (0,735 kg at 16,80): its line is the weight and its total weight x price.
    <Fact>
    Public Sub Articulo_Por_Kilos_Hecho_En_M_ART_Se_Pesa()
        Using Mensajes As New Mensajes_Del_Programa, Deshacer As New Deshacer
            Using A As FR_MANT = ScreensTests.Abre("M-ART")
                Deshacer.Contadores()
                Deshacer.Filas("DELETE FROM ARA WHERE ARTARA = '990771'; DELETE FROM ART WHERE CODART = '990771'")
                ScreensTests.Paso(A, "Selecciona", False, "", "", "", "")
                ScreensTests.Paso(A, "Altas")
                A.Texto("CODART").Text = "990771" : A.Texto("DESART").Text = "JAMON AL CORTE" : A.Texto("FAMART").Text = "3"
                A.Texto("PV1ART").Text = "16,80" : A.Texto("IVAART").Text = "2" : A.Texto("KOUART").Text = "K"
                Assert.True(ScreensTests.Paso(A, "Graba_Datos", ""))
            End Using
            Using F As FR_MANT = ScreensTests.Abre("TPV-TAC")
                Try
                    Con_Balanza(F, "0.735")
                    Toca(F, "FAM03")
                    Toca(F, "ART00000030102")
                    Deshacer.Documento_Hecho("CAC", "DAC", "TIC", "0", F.TextoText("NUMCAC"))
                    Dim Linea As DataRow = Comun_Publico.Sel_Valores("", "SELECT CODDAC, CANDAC, PESDAC, TOTDAC FROM DAC WHERE DOCDAC = 'TIC' AND CDCDAC = @P1", F.TextoText("NUMCAC")).Tables(0).Rows(0)
                    Assert.Equal("990771|0|0,735|12,35", Trim(Linea(0)) & "|" & CDbl(Linea(1)) & "|" & CDbl(Linea(2)) & "|" & CDbl(Linea(3)))
                Finally
                    Sin_Balanza()
                End Try
            End Using
        End Using
    End Sub

    ' A line with no article is no line on a supplier's order either (CODDPP's lower bound "-", as on
    ' M-CAC's CODDAC): the line check refuses it with the range's message.
    <Fact>
    Public Sub Linea_Sin_Articulo_No_Pasa_En_El_Pedido_A_Proveedor()
        Using Mensajes As New Mensajes_Del_Programa, F As FR_MANT = ScreensTests.Abre("M-CPP")
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Altas")
            ScreensTests.Paso(F, "Inserta_Linea", F.Gi("DPP"))
            Assert.False(ScreensTests.Paso(F, "Linea_ok", F.Gi("DPP")))
            Assert.Equal("<< AVISO >>: CODDPP valores entre ""-"" y """"", F.Msg2.Text)
        End Using
    End Sub

    ' The idle lock: a button touched after BLQAUT seconds without use asks for an employee's password
    ' (U-USUPAS) until one is right, and the session goes on as that employee. The password is typed
    ' and Aceptar clicked: the click first takes the focus from the text, and a prompt that is still
    ' open then takes it. Past the gate the prompt takes the send its paint would take. A prompt
    ' asked once too often gets "DE MAS" in its hidden DATO, to end the lock.
    <Fact>
    Public Sub Bloqueo_Pide_La_Clave_Del_Empleado()
        Dim Claves As New Queue(Of String)({"MALA", "ADMIN"})
        Dim Atendida As FR_MANT = Nothing
        Using Mensajes As New Mensajes_Del_Programa, F As FR_MANT = ScreensTests.Abre("TPV-TAC"), Reloj As New Timer With {.Interval = 200}
            AddHandler Reloj.Tick, Sub()
                                       Dim Pide As FR_MANT = Comun_Publico.Forms.Where(Function(P) P.Nombre = "U-USUPAS" AndAlso P.Panta IsNot Nothing AndAlso P.Panta.Visible).Select(Function(P) P.Panta).LastOrDefault()
                                       If Pide Is Nothing OrElse Pide Is Atendida Then Exit Sub
                                       Atendida = Pide
                                       Atendida.Procesa_Funcion("(FUN-PREP-ENVIO=TPV-TAC|U-USUPAS|0|Comm_UCFGACC|DATO)")
                                       Dim Clave As MiTextbox = Atendida.Texto("PASUSU")
                                       If Claves.Count = 0 Then Claves.Enqueue("DE MAS") : Clave = Atendida.Texto("DATO")
                                       ScreensTests.Paso(Atendida, "Text_KeyDown", Clave, New KeyEventArgs(Keys.A))
                                       Clave.Text = Claves.Dequeue()
                                       ScreensTests.Paso(Atendida, "Text_LostFocus", Clave, EventArgs.Empty)
                                       If Atendida.Visible Then ScreensTests.Paso(Atendida, "Boton_Click", Atendida.Boton("HER-ENV"), EventArgs.Empty)
                                   End Sub
            Reloj.Start()
            Comun_Publico.Glo_Usu = "OTRO"
            Comun_Publico.BloqueoSegundos = 60
            Comun_Publico.UltimoSegundoTecleado = Date.Now.AddMinutes(-2)
            Try
                ScreensTests.Paso(F, "Boton_Click", F.Boton("IMPYCOB"), EventArgs.Empty)
                Assert.Empty(Claves)
                Assert.Equal("ADMIN", Comun_Publico.Glo_Usu)
            Finally
                Comun_Publico.BloqueoSegundos = 0
            End Try
        End Using
    End Sub

    ' The touch keypad: with TECTAC S a double click in a text opens TAC-TEC (FUN-TECLADOTAC), over
    ' the screen, with the keys that type into that text.
    <Fact>
    Public Sub Teclado_Tactil_Se_Abre_Sobre_La_Pantalla()
        Using Mensajes As New Mensajes_Del_Programa, F As FR_MANT = ScreensTests.Abre("TPV-TAC")
            Comun_Publico.Par_Tab.Columns.Add("TECTAC").Caption = "S"
            ScreensTests.Paso(F, "Text_DoubleClick", F.Texto("CANTIDAD"), EventArgs.Empty)
            Assert.Equal("TAC-TEC", Comun_Publico.Forms(Comun_Publico.Glo_PantaTacTec).Nombre)
            Using Teclado As FR_MANT = Comun_Publico.Forms(Comun_Publico.Glo_PantaTacTec).Panta
                Assert.True(Teclado.TopMost)
                Assert.Equal("(FUN-MANT-TECLA=7)", Teclado.Boton("T7").Acc)
            End Using
        End Using
    End Sub

End Class
