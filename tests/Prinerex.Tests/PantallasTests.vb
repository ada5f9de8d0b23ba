Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Prinerex

' The screens that the program's own handlers open (U-PASSWORD, U-CFG-ACC, U-CAL, U-CONFIG), the help,
' the screen designer, the SQL console and the lights of PRINCIPAL, from the shipped databases and
' settings (db/, install/), opened as the program opens them (ScreensTests.Abre). Without a licence
' the screens stop loading at Check_Licen with their buttons off: past that gate the tests call the
' steps that the buttons and keys take. Needs the services of scripts/test.sh.
Public Class PantallasTests
    Implements IDisposable

    ' The answers to the program's questions: Yes to each message box that asks, and in turn the texts
    ' of Respuestas to its input boxes (the other boxes are closed).
    Private ReadOnly Respuestas As New Queue(Of String)
    Private WithEvents Reloj As New Timer With {.Interval = 100, .Enabled = True}

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form)().Where(Function(X) Not TypeOf X Is FR_MANT AndAlso X.Visible).ToList()
            Dim Botones = F.Controls.OfType(Of Button)()
            Dim Texto As TextBox = F.Controls.OfType(Of TextBox)().FirstOrDefault()
            If F.GetType().Name.Contains("MessageBox") Then
                Dim Si As Button = Botones.FirstOrDefault(Function(B) {"Yes", "Sí"}.Contains(B.Text.Replace("&", "")))
                If Si IsNot Nothing Then Si.PerformClick() Else F.Close()
            ElseIf Texto IsNot Nothing AndAlso F.AcceptButton IsNot Nothing AndAlso Respuestas.Count > 0 Then
                Texto.Text = Respuestas.Dequeue()
                F.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Reloj.Dispose()
        ' The families of the SQL console's test go, for the other classes' tests, and so does its DELETE's
        ' entry in the control log (CTR).
        If Comun_Publico.SqlServer Then Datos.Sql("DELETE FROM FAM WHERE CODFAM > 97", "", False, True)
        If Comun_Publico.SqlServer Then Datos.Sql("DELETE FROM CTR WHERE TXTCTR = 'SQL: DELETE FROM FAM WHERE CODFAM = 99'", "", False, True)
    End Sub

    Private Shared Function Paso(F As Object, Nombre As String, ParamArray Argumentos() As Object) As Object
        Return F.GetType().GetMethod(Nombre, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).Invoke(F, Argumentos)
    End Function

    ' Runs Accion on the screen once it shows (the modal ones wait for it).
    Private Shared Sub Cuando_Abra(Nombre As String, Accion As Action(Of FR_MANT))
        Dim Espera As New Timer With {.Interval = 200}
        AddHandler Espera.Tick, Sub()
                                    Dim Abierta = Comun_Publico.Forms.LastOrDefault(Function(P) P.Nombre = Nombre AndAlso P.Panta IsNot Nothing AndAlso P.Panta.Visible)
                                    If Abierta.Panta Is Nothing Then Exit Sub
                                    Espera.Stop()
                                    Accion(Abierta.Panta)
                                End Sub
        Espera.Start()
    End Sub

    Private Shared Function Dato(Consulta As String, Optional Cnn As String = "") As Object
        Return Datos.Sel(Consulta, "", Cnn).Tables(0).Rows(0)(0)
    End Function

    ' The colour that most of a light's picture shows.
    Private Shared Function Color_Luz(Imagen As Image) As String
        Dim Rojo, Verde As Long
        Dim Mapa As New Bitmap(Imagen)
        For X As Integer = 0 To Mapa.Width - 1
            For Y As Integer = 0 To Mapa.Height - 1
                Dim Punto As Color = Mapa.GetPixel(X, Y)
                If Punto.A > 128 Then Rojo += Punto.R : Verde += Punto.G
            Next
        Next
        Return If(Verde > 1.5 * Rojo, "verde", If(Rojo > 1.5 * Verde, "rojo", "ámbar"))
    End Function

    ' The lights of PRINCIPAL (ACTUASEM): each SEMnn parameter names a CFGSEM row, whose query gives the
    ' value and whose limits the colour: one pending delivery note is green, one article short of stock
    ' red; SEM03 to SEM10 have no row and hide.
    <Fact>
    Public Sub Semaforos_De_Principal_Toman_Su_Color_De_Cfgsem()
        Using F As FR_MANT = ScreensTests.Abre("PRINCIPAL")
            Paso(F, "Actua_Sema")
            Assert.Equal("Albaranes pendientes", Trim(F.Boton("SEM01").Text))
            Assert.Equal("(FUN-ABRE-PANTA=M-CAC)", F.Boton("SEM01").Acc)
            Assert.Equal("verde", Color_Luz(F.Boton("SEM01").Image))
            Assert.Equal("rojo", Color_Luz(F.Boton("SEM02").Image))
            Assert.False(F.Boton("SEM03").Visible)
            Assert.True(F.Boton("ACTUASEM").Visible)
        End Using
    End Sub

    ' ACTUASEM pressed while the start screen is not open (started from another screen, since closed):
    ' the lights of the screen whose button it is are read again.
    <Fact>
    Public Sub Actuasem_Sin_La_Pantalla_Inicial_Abierta()
        Using F As FR_MANT = ScreensTests.Abre("PRINCIPAL")
            Comun_Publico.Pantalla_Inicial = "U-ACERCADE"
            Try
                Paso(F, "Actua_Sema")
                Assert.Equal("verde", Color_Luz(F.Boton("SEM01").Image))
                Assert.False(F.Boton("SEM03").Visible)
            Finally
                Comun_Publico.Pantalla_Inicial = "PRINCIPAL"
            End Try
        End Using
    End Sub

    ' F1 opens the help of the screen (FR_AYUDA): the RTF of install/AYUDA-7 on the program's drive C:
    ' (the folder C: of the working folder, as scripts/start.sh runs the program).
    <Fact>
    Public Sub F1_Abre_La_Ayuda_De_La_Pantalla()
        Dim Anterior As String = Directory.GetCurrentDirectory()
        Dim Unidad As String = Carpeta_Nueva("ayuda")
        Directory.CreateDirectory(Path.Combine(Unidad, "C:", "AYUDA-7"))
        File.Copy(Path.Combine(Anterior, "..", "..", "..", "..", "..", "install", "AYUDA-7", "A-M-ART.RTF"), Path.Combine(Unidad, "C:", "AYUDA-7", "A-M-ART.RTF"))
        Directory.SetCurrentDirectory(Unidad)
        Try
            Using F As FR_MANT = ScreensTests.Abre("M-ART")
                Comun_Publico.Config_Path = "C:\WSOFYS-7\"
                Paso(F, "FR_MANT_KeyDown", F, New KeyEventArgs(Keys.F1))
                Dim Ayuda As FR_AYUDA = Application.OpenForms.OfType(Of FR_AYUDA)().Single()
                Ayuda.Refresh()
                Assert.Contains("Artículos (M-ART)", Ayuda.PantallaTxt.Text)
                Ayuda.Close()
            End Using
        Finally
            Directory.SetCurrentDirectory(Anterior)
        End Try
    End Sub

    ' ESC with the list last entered (Lista_Enter) closes a screen not kept in memory.
    <Fact>
    Public Sub Esc_Desde_La_Lista_Cierra_La_Pantalla()
        Using F As FR_MANT = ScreensTests.Abre("M-ART")
            Paso(F, "Lista_Enter", Nothing, EventArgs.Empty)
            Paso(F, "FR_MANT_KeyDown", F, New KeyEventArgs(Keys.Escape))
            Assert.False(F.Visible)
        End Using
    End Sub

    ' A button with a password asks for it in U-PASSWORD: the wrong one stops the button, the right
    ' one lets it open its screen.
    <Fact>
    Public Sub Boton_Con_Clave_Pide_La_Clave()
        Using F As FR_MANT = ScreensTests.Abre("U-CONFIG")
            Dim Boton As MiButton = F.Boton("TAREAS")
            Boton.Pas = "ADMIN" : Boton.Enabled = True
            For Each Clave In {"OTRA", "ADMIN"}
                Cuando_Abra("U-PASSWORD", Sub(P)
                                            P.Procesa_Funcion("(FUN-PREP-ENVIO=U-CONFIG|U-PASSWORD|0|Comm_UCFGACC|DATO)")
                                            P.Texto("DATO").Text = Clave
                                            Paso(P, "Envia")
                                        End Sub)
                Paso(F, "Boton_Click", Boton, EventArgs.Empty)
                Assert.Equal(Clave = "ADMIN", Comun_Publico.IForm("M-CFGTAR") <> -1)
            Next
        End Using
    End Sub

    ' A date field's calendar button (C_FECCAC, of a new delivery note) opens U-CAL, modal: the day picked
    ' in its calendar goes to FECHA, and HER-ENV sends it back to the field when the screen is active again
    ' (past the gate, which drops the send that the button prepares, FUN-PREP-ENVIO prepares it).
    <Fact>
    Public Sub Calendario_Pone_El_Dia_Elegido_En_El_Campo()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC")
            Paso(F, "Altas")
            Dim Boton As MiButton = F.Boton("C_FECCAC")
            Boton.Enabled = True
            Cuando_Abra("U-CAL", Sub(P)
                                     P.Procesa_Funcion("(FUN-PREP-ENVIO=M-CAC|U-CAL|0|FECCAC|FECHA)")
                                     CType(GetType(FR_MANT).GetField("Cal", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(P), MonthCalendar).SetDate(New Date(2024, 3, 15))
                                     Paso(P, "Envia")
                                 End Sub)
            Paso(F, "Boton_Click", Boton, EventArgs.Empty)
            Paso(F, "FR_MANT_Activated", F, EventArgs.Empty)
            Assert.Equal("15/03/2024", F.Texto("FECCAC").Text)
        End Using
    End Sub

    ' In design mode (CONFIG.TXT without NODISEÑO) a right click on a label takes it to the designer;
    ' its text changed there and saved (Graba) is the configuration's, and the screen shows it when it
    ' is opened again with its configuration read anew (FUN-CARGA-CONF=M-ART), once.
    <Fact>
    Public Sub Disenador_Graba_El_Texto_De_Una_Etiqueta()
        ScreensTests.Abre("PRINCIPAL").Close()
        Comun_Publico.Glo_Diseño = True
        Comun_Publico.DiseñoFrm = New Diseny
        Comun_Publico.DiseñoFrm.Show()
        Try
            Using F As FR_MANT = ScreensTests.Abre("M-ART")
                Dim Etiqueta As Control = F.Controls.Find("LBLL_CODART", True).Single()
                Paso(F, "Label_MouseUp", Etiqueta, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                Comun_Publico.DiseñoFrm.LblTexto.Text = "Referencia"
                Comun_Publico.DiseñoFrm.Graba.PerformClick()
                Assert.Equal("Referencia", Trim(Dato("SELECT TXTLBL FROM LBL WHERE FRMLBL = 'M-ART' AND NOMLBL = 'L_CODART'", Comun_Publico.Config_ConnSql)))
                Comun_Publico.DiseñoFrm.AmedidaS.Checked = True
                Comun_Publico.DiseñoFrm.Graba.PerformClick()
                Assert.Equal(CStr(Etiqueta.Left), Trim(Dato("SELECT VALCFGPRE FROM CFGPRE WHERE CLACFGPRE = 'LBL.M-ART.L_CODART.POXLBL'")))
                F.Procesa_Funcion("(FUN-CARGA-CONF=M-ART)")
            End Using
            Using F As FR_MANT = ScreensTests.Abre("M-ART")
                Assert.Equal("Referencia", F.Controls.Find("LBLL_CODART", True).Single().Text)
            End Using
        Finally
            Datos.Sql("UPDATE LBL SET TXTLBL = 'Código', VISLBL = '', FNOLBL = '', FTALBL = 0, FTILBL = '', COLLBL = '', COFLBL = '' WHERE FRMLBL = 'M-ART' AND NOMLBL = 'L_CODART'", Comun_Publico.Config_ConnSql, False, True)
            Datos.Sql("DELETE FROM CFGPRE WHERE CLACFGPRE LIKE 'LBL.M-ART.%'", "", False, True)
            Comun_Publico.DiseñoFrm.Close()
            Comun_Publico.Glo_Diseño = False
        End Try
    End Sub

    ' A field's preference whose value holds XSUSTITUYE=old|new (Carga_Cfg_Fila, as at the start)
    ' replaces that part of the field's own column, here the text (TXTTXT) of M-ART's CODART.
    <Fact>
    Public Sub Preferencia_Sustituye_Parte_Del_Texto_De_Un_Campo()
        ScreensTests.Inicia()
        Dim Fila As DataRow = Comun_Publico.DsCFGPRE.Tables(0).NewRow
        Fila("USUCFGPRE") = "ADMIN" : Fila("CLACFGPRE") = "TXT.M-ART.CODART.TXTTXT" : Fila("VALCFGPRE") = "(XSUSTITUYE=del artículo|de la referencia)"
        Try
            Comun_Publico.Carga_Cfg_Fila(Fila, True)
            Assert.Equal("Código de la referencia", Trim(Comun_Publico.DsTXT.Tables(0).Select("FRMTXT = 'M-ART' AND NOMTXT = 'CODART'")(0)("TXTTXT")))
        Finally
            For Each Campo As DataRow In Comun_Publico.DsTXT.Tables(0).Select("FRMTXT = 'M-ART' AND NOMTXT = 'CODART'")
                Campo("TXTTXT") = "Código del artículo" : Campo("AMED") = False
            Next
        End Try
    End Sub

    ' U-CONFIG's COPIARPANT (FUN-COPIARPANT) copies a shipped screen under a new name, its rows in every
    ' table of the screens (Graba by the keys of CONFIG's FIC): the copy opens with the same fields. The
    ' message boxes are only closed (Mensajes_Del_Programa), as a Yes to "¿Desea reintentar?" would repeat
    ' a failed statement for ever.
    <Fact>
    Public Sub Copiar_Pantalla_Copia_Una_Pantalla_Con_Sus_Campos()
        Using F As FR_MANT = ScreensTests.Abre("U-CONFIG"), Avisos As New Mensajes_Del_Programa,
              Respuestas As New Respuestas_Al_Programa("PANTALLA INICIAL:", "M-ART", "FICHERO INICIAL:", "ART", "PANTALLA FINAL:", "M-ARTCOPIA",
                                                       "FICHERO FINAL:", "ART", "1.-", "", "2.-", "", "3.-", "")
            Reloj.Stop()
            F.Procesa_Acciones(F.Boton("COPIARPANT").Acc)
        End Using
        Dim Campos = Function(P As FR_MANT) String.Join(",", CType(GetType(FR_MANT).GetField("MTxt", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(P), MiTextbox()).Where(Function(T) T IsNot Nothing).Select(Function(T) T.Nombre))
        Try
            Using Copia As FR_MANT = ScreensTests.Abre("M-ARTCOPIA"), Original As FR_MANT = ScreensTests.Abre("M-ART")
                Assert.Contains("CODART", Campos(Original))
                Assert.Equal(Campos(Original), Campos(Copia))
            End Using
        Finally
            ' The copy goes from the screens' tables, for the next run's copy.
            Datos.Sql("DELETE FROM FRM WHERE NOMFRM = 'M-ARTCOPIA'", Comun_Publico.Config_ConnSql, False, True)
            For Each Tabla In {"LBL", "LIS", "TXT", "BOT", "CUA", "GRA", "DIV", "CSS"}
                Datos.Sql("DELETE FROM " & Tabla & " WHERE FRM" & Tabla & " = 'M-ARTCOPIA'", Comun_Publico.Config_ConnSql, False, True)
            Next
        End Try
    End Sub

    ' The SQL console from the technician's console (its ISQL button): a SELECT fills the grid; a DELETE
    ' shows the rows it will delete, and deletes them when confirmed (DELUPD); the export writes the
    ' rows to RESULT.TXT.
    <Fact>
    Public Sub Consola_Sql_Selecciona_Borra_Y_Exporta()
        Using F As FR_MANT = ScreensTests.Abre("U-CFG-ACC")
            Datos.Sql("INSERT INTO FAM (CODFAM, NOMFAM) VALUES (98, 'PRUEBA 1'), (99, 'PRUEBA 2')", "", False, True)
            Comun_Publico.WsofysPath = Carpeta_Nueva("isql")
            F.Procesa_Acciones(F.Boton("ISQL").Acc)
            Using Consola As iSql = Application.OpenForms.OfType(Of iSql)().Single()
                Consola.SqlTxt.Text = "SELECT * FROM FAM WHERE CODFAM > 97"
                Consola.Ejecutar.PerformClick()
                Assert.Equal("Registros: 2", Consola.Registros.Text)
                Consola.SqlTxt.Text = "DELETE FROM FAM WHERE CODFAM = 99"
                Consola.Ejecutar.PerformClick()
                Assert.Equal("Registros: 1", Consola.Registros.Text)
                Assert.Equal(2, CInt(Dato("SELECT COUNT(*) FROM FAM WHERE CODFAM > 97")))
                Consola.DELUPD.PerformClick()
                Assert.Equal(1, CInt(Dato("SELECT COUNT(*) FROM FAM WHERE CODFAM > 97")))
                Consola.SqlTxt.Text = "SELECT CODFAM, NOMFAM FROM FAM WHERE CODFAM > 97"
                Consola.Ejecutar.PerformClick()
                Paso(Consola, "Exportar_Click", Consola, EventArgs.Empty)
                Assert.Contains("98" & vbTab & "'PRUEBA 1'", File.ReadAllText(Path.Combine(Comun_Publico.WsofysPath, "RESULT.TXT")))
            End Using
        End Using
    End Sub

    ' The SQL console after a query that fails keeps the rows it shows (the grid's cell can move), and
    ' an UPDATE whose WHERE starts a new line shows the rows it will change.
    <Fact>
    Public Sub Consola_Sql_Tras_Un_Error_Y_Update_Con_El_Where_En_Otra_Linea()
        Using F As FR_MANT = ScreensTests.Abre("U-CFG-ACC")
            Datos.Sql("INSERT INTO FAM (CODFAM, NOMFAM) VALUES (98, 'PRUEBA 1'), (99, 'PRUEBA 2')", "", False, True)
            F.Procesa_Acciones(F.Boton("ISQL").Acc)
            Using Consola As iSql = Application.OpenForms.OfType(Of iSql)().Single()
                Consola.SqlTxt.Text = "SELECT CODFAM, NOMFAM FROM FAM WHERE CODFAM > 97"
                Consola.Ejecutar.PerformClick()
                Consola.SqlTxt.Text = "SELECT * FROM FAM WHERE CODIGO = 98"
                Consola.Ejecutar.PerformClick()
                Consola.GridDatos.CurrentCell = New DataGridCell(1, 0)
                Assert.EndsWith("2 de 2", Consola.GridDatos.CaptionText)
                Consola.SqlTxt.Text = "UPDATE FAM SET NOMFAM = 'PRUEBA 3'" & vbCrLf & "WHERE CODFAM = 98"
                Consola.Ejecutar.PerformClick()
                Assert.Equal("Registros: 1", Consola.Registros.Text)
            End Using
        End Using
    End Sub

    ' A customer made on M-CLI gets its address 1 (DIE, a copy of its own: TR_CLI_INS), the one its
    ' documents point at (DIXCLI, DIECAC). The customer and its address go at the end.
    <Fact>
    Public Sub Cliente_Nuevo_Tiene_La_Direccion_De_Sus_Documentos()
        Try
            Using F As FR_MANT = ScreensTests.Abre("M-CLI")
                Paso(F, "Selecciona", False, "", "", "", "")
                Paso(F, "Altas")
                F.Texto("CODCLI").Text = "9701" : F.Texto("NOMCLI").Text = "CLIENTE NUEVO" : F.Texto("DIRCLI").Text = "CALLE MAYOR, 1"
                Assert.True(Paso(F, "Graba_Datos", ""))
            End Using
            Assert.Equal(1, CInt(Dato("SELECT DIXCLI FROM CLI WHERE CODCLI = 9701")))
            Assert.Equal("CALLE MAYOR, 1", Trim(Dato("SELECT DIEDIE FROM CLI INNER JOIN DIE ON CLIDIE = CODCLI AND CODDIE = DIXCLI WHERE CODCLI = 9701")))
        Finally
            Datos.Sql("DELETE FROM CLI WHERE CODCLI = 9701", "", False, True)
            Datos.Sql("DELETE FROM DIE WHERE CLIDIE = 9701", "", False, True)
        End Try
    End Sub

    ' A name with an apostrophe that fills its field (NOMCLI, 50 on M-CLI) is written whole, with no
    ' warning that it was cut. The customer and its address go at the end.
    <Fact>
    Public Sub Nombre_Con_Apostrofo_Que_Llena_El_Campo_Se_Graba_Entero()
        Dim Nombre As String = "CAFE BAR L'ESCALA DE LA COSTA BRAVA, PASEO DEL MAR"
        Try
            Using F As FR_MANT = ScreensTests.Abre("M-CLI")
                Paso(F, "Selecciona", False, "", "", "", "")
                Paso(F, "Altas")
                F.Texto("CODCLI").Text = "9702" : F.Texto("NOMCLI").Text = Nombre
                Assert.True(Paso(F, "Graba_Datos", ""))
            End Using
            Assert.Equal(Nombre, Trim(Dato("SELECT NOMCLI FROM CLI WHERE CODCLI = 9702")))
        Finally
            Datos.Sql("DELETE FROM CLI WHERE CODCLI = 9702", "", False, True)
            Datos.Sql("DELETE FROM DIE WHERE CLIDIE = 9702", "", False, True)
        End Try
    End Sub

    ' A line written with no units and no warehouse (M-CAC has no field for them) takes the database's
    ' (Graba, from Ds_Fic): 1 unit and warehouse 1 (WAL), which the program's constraints ask for
    ' (DAC_RESTRICCIONES, FK_DAC_ARA). The line goes at the end.
    <Fact>
    Public Sub Linea_Sin_Unidades_Ni_Almacen_Se_Graba_Con_1_Y_1()
        ScreensTests.Inicia()
        Dim Lineas As New DataTable("DAC")
        For Each Columna In {"DOCDAC", "TIPDAC", "CODDAC"} : Lineas.Columns.Add(Columna) : Next
        For Each Columna In {"CDCDAC", "LINDAC", "CANDAC"} : Lineas.Columns.Add(Columna, GetType(Decimal)) : Next
        Lineas.Rows.Add("ALB", "0", "0001", 1, 90, 2)
        Try
            Datos.Graba("DAC", Lineas.Rows(0), "A")
            Assert.Equal(1D, CDec(Dato("SELECT UNIDAC FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = 1 AND LINDAC = 90")))
            Assert.Equal(1, CInt(Dato("SELECT ALMDAC FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = 1 AND LINDAC = 90")))
        Finally
            Datos.Sql("DELETE FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = 1 AND LINDAC = 90", "", False, True)
        End Try
    End Sub

End Class
