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

    Private ReadOnly Mensajes As New Mensajes_Del_Programa

    Public Sub Dispose() Implements IDisposable.Dispose
        Mensajes.Dispose()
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

End Class
