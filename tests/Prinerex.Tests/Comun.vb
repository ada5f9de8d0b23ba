Imports System.Reflection
Imports System.Windows.Forms
Imports Prinerex

' Shared by the tests that run the program's jobs.

''' <summary>
''' The text of each message box the program shows while it lives; a question that holds one of Si is
''' answered Yes, each other box is closed at once. A box that another live watcher answers (its text
''' holds one of that watcher's texts in Atendidos) is left to it: neither closed nor recorded here.
''' </summary>
Friend Class Mensajes_Del_Programa
    Implements IDisposable

    ''' <summary>The texts that each live watcher answers (itself the key), so that one watcher handles each box.</summary>
    Friend Shared ReadOnly Atendidos As New Dictionary(Of Object, String())

    Public ReadOnly Textos As New List(Of String)
    Private ReadOnly Si() As String
    Private WithEvents Reloj As New Timer With {.Interval = 100}

    Public Sub New(ParamArray Si() As String)
        Me.Si = Si
        Atendidos(Me) = Si
        Reloj.Start()
    End Sub

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
        For Each F As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If F.GetType().Name.Contains("MessageBox") Then
                Dim Texto As String = CStr(F.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F))
                Dim Mia As Boolean = Si.Any(Function(P) Texto.Contains(P))
                If Not Mia AndAlso Atendidos.Values.Any(Function(A) A.Any(Function(P) Texto.Contains(P))) Then Continue For
                Textos.Add(Texto)
                If Mia Then F.DialogResult = DialogResult.Yes Else F.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Atendidos.Remove(Me)
        Reloj.Dispose()
    End Sub
End Class

''' <summary>
''' Answers the program's input boxes while it lives: Pares are question and answer, a box whose
''' question holds one gets its answer and is accepted.
''' </summary>
Friend Class Respuestas_Al_Programa
    Implements IDisposable

    Private ReadOnly Pares() As String
    Private WithEvents Reloj As New Timer With {.Interval = 100}

    Public Sub New(ParamArray Pares() As String)
        Me.Pares = Pares
        Reloj.Start()
    End Sub

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            For I As Integer = 0 To Pares.Length - 1 Step 2
                If F.Controls.OfType(Of Label)().Any(Function(L) L.Text.Contains(Pares(I))) AndAlso F.Controls.OfType(Of TextBox)().Any() Then
                    F.Controls.OfType(Of TextBox)().First().Text = Pares(I + 1)
                    F.DialogResult = DialogResult.OK
                End If
            Next
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Reloj.Dispose()
    End Sub
End Class

''' <summary>
''' What a test leaves in the shared databases, put back at its end (Dispose), the last step first, so
''' that a second run finds them as the first: the rows it made, the counters it moved and the rows it
''' set aside.
''' </summary>
Friend Class Deshacer
    Implements IDisposable

    Private ReadOnly Pasos As New List(Of Object())

    ''' <summary>Orden (its values Valores, @P1...) run at the test's end.</summary>
    Public Sub Al_Final(Orden As String, ParamArray Valores() As Object)
        Pasos.Add({Orden, Valores})
    End Sub

    ''' <summary>
    ''' Rows of fixed keys that a test writes: Borrar run before (a run that stopped may have left them)
    ''' and at its end; then the Altas.
    ''' </summary>
    Public Sub Filas(Borrar As String, ParamArray Altas() As String)
        Al_Final(Borrar)
        For Each Orden As String In {Borrar}.Concat(Altas)
            Comun_Publico.Sql_Valores("", Orden)
        Next
    End Sub

    ''' <summary>
    ''' The document Doc/Tip/Numero of the header table Cab and its lines Det, deleted (the lines first)
    ''' at the test's end; with Antes (a number of the test's own, not one just made) also before. Gives
    ''' the lines' column of the number (CDP where Cab is a supplier's, ending in P).
    ''' </summary>
    Public Function Documento_Hecho(Cab As String, Det As String, Doc As String, Tip As String, Numero As Object, Optional Antes As Boolean = False) As String
        Dim Num As String = If(Cab.EndsWith("P"), "CDP", "CDC")
        Dim Sitio As Integer = Pasos.Count
        For Each Orden As String In {"DELETE FROM " & Det & " WHERE DOC" & Det & " = @P1 AND TIP" & Det & " = @P2 AND " & Num & Det & " = @P3",
                                     "DELETE FROM " & Cab & " WHERE DOC" & Cab & " = @P1 AND TIP" & Cab & " = @P2 AND NUM" & Cab & " = @P3"}
            If Antes Then Comun_Publico.Sql_Valores("", Orden, Doc, Tip, Numero)
            Pasos.Insert(Sitio, {Orden, New Object() {Doc, Tip, Numero}})
        Next
        Return Num
    End Function

    ''' <summary>Every counter (ACU), put back at the test's end where the test found it.</summary>
    Public Sub Contadores()
        For Each R As DataRow In Comun_Publico.Sel_Valores("", "SELECT DRNACU, NUMACU FROM ACU").Tables(0).Rows
            Al_Final("UPDATE ACU SET NUMACU = @P1 WHERE DRNACU = @P2", R(1), R(0))
        Next
    End Sub

    ''' <summary>
    ''' Rows already there (shipped or a user's) where a test writes its own: Columna goes from Valor to
    ''' Apartado (Condicion: " AND ..." of the rows), and at the test's end the rows at Valor, the test's,
    ''' are deleted and those set aside put back. Rows that a run which stopped set aside are put back
    ''' first, in place of what that run left at Valor. Rows move with the table's triggers off, as the
    ''' migrations switch them off, so that they come back as they were (PRO's would rewrite an address).
    ''' </summary>
    Public Sub Aparta(Tabla As String, Columna As String, Valor As Object, Apartado As Object, Optional Condicion As String = "")
        Dim Mueve As String = "ALTER TABLE " & Tabla & " DISABLE TRIGGER ALL; UPDATE " & Tabla & " SET " & Columna & " = @P1 WHERE " &
                              Columna & " = @P2" & Condicion & "; ALTER TABLE " & Tabla & " ENABLE TRIGGER ALL"
        Dim Borra As String = "DELETE FROM " & Tabla & " WHERE " & Columna & " = @P1" & Condicion
        If CInt(Comun_Publico.Sel_Valores("", "SELECT COUNT(*) FROM " & Tabla & " WHERE " & Columna & " = @P1" & Condicion, Apartado).Tables(0).Rows(0)(0)) > 0 Then
            Comun_Publico.Sql_Valores("", Borra, Valor)
            Comun_Publico.Sql_Valores("", Mueve, Valor, Apartado)
        End If
        Comun_Publico.Sql_Valores("", Mueve, Apartado, Valor)
        Al_Final(Mueve, Valor, Apartado)
        Al_Final(Borra, Valor)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' What a test did not make (a database it never made, say) is no error here.
        Dim Avisa As Boolean = Comun_Publico.Avisa_Error
        Comun_Publico.Avisa_Error = False
        For Each Paso As Object() In Enumerable.Reverse(Pasos)
            Comun_Publico.Sql_Valores("", CStr(Paso(0)), CType(Paso(1), Object()))
        Next
        Comun_Publico.Avisa_Error = Avisa
    End Sub
End Class

Friend Module Comun

    ''' <summary>
    ''' The company database EMP1 of scripts/services.sh through the SQL Server stand-in (or the
    ''' SOFYSSQL.TXT line in PRINEREX_EMPRESA), as the login leaves it: SqlDatos, the open connection,
    ''' the listings' settings (CFGLIS), the tables' keys and the columns' captions (CONFIG's FIC and
    ''' COL, or PRINEREX_CONFIG_SQL).
    ''' </summary>
    Friend Sub Conecta_Empresa()
        Comun_Publico.SqlServer = True
        Comun_Publico.SqlDatos = Datos.Genera_Cnn(If(Environment.GetEnvironmentVariable("PRINEREX_EMPRESA"), "SQLSERVER|127.0.0.1,1433|EMP1|sa|clave"), "")
        Datos.Conecta(Comun_Publico.SqlDatos)
        Comun_Publico.Carga_Lis()
        ' The key columns of each table, as the start builds Clv from CONFIG's FIC (Comun_Publico.Carga_Cfg.vb).
        Dim Config As String = Datos.Genera_Cnn(If(Environment.GetEnvironmentVariable("PRINEREX_CONFIG_SQL"), "SQLSERVER|127.0.0.1,1433|CONFIG|sa|clave"), "")
        Comun_Publico.Clv = New DataSet
        For Each Fic As DataRow In Datos.Sel("SELECT CODFIC, CLVFIC FROM FIC", "", Config).Tables(0).Rows
            Dim Tabla As New DataTable(Trim(Fic("CODFIC")))
            For Each Columna As String In Split(Fic("CLVFIC"), ",")
                Tabla.Columns.Add(Trim(Columna), GetType(String))
            Next
            Comun_Publico.Clv.Tables.Add(Tabla)
        Next
        Comun_Publico.DsCOL = Datos.Sel("SELECT FICCOL, NOMCOL, TXTCOL FROM COL", "", Config)
    End Sub

    ''' <summary>
    ''' The company parameters that a test sets, as Par reads them: a column each, its caption the value.
    ''' </summary>
    Friend Sub Parametros(ParamArray Pares() As String)
        Dim T As New DataTable("PAR")
        For I As Integer = 0 To Pares.Length - 1 Step 2
            T.Columns.Add(Pares(I)).Caption = Pares(I + 1)
        Next
        Comun_Publico.Par_Tab = T
    End Sub

    ''' <summary>One tick of the screen's timer (Reloj_Tick), as the clock gives it.</summary>
    Friend Sub Reloj(Pantalla As FR_MANT)
        GetType(FR_MANT).GetMethod("Reloj_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Pantalla, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>A screen closed as by its exit button (Saliendo), so that its timer stops.</summary>
    Friend Sub Cierra_Pantalla(Pantalla As FR_MANT)
        GetType(FR_MANT).GetField("Saliendo", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Pantalla, True)
        Pantalla.Close()
    End Sub

    ''' <summary>The mouse's Evento (OnMouseDown, OnMouseMove, OnMouseUp) with the left button at X, Y of Control.</summary>
    Friend Sub Raton(Control As Control, Evento As String, X As Integer, Y As Integer)
        GetType(Control).GetMethod(Evento, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
    End Sub

    ''' <summary>A new empty folder for one test.</summary>
    Friend Function Carpeta_Nueva(Prefijo As String) As String
        Dim Carpeta As String = Path.Combine(Path.GetTempPath(), Prefijo & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Carpeta)
        Return Carpeta
    End Function

    ''' <summary>
    ''' A new note (HER-ALT, the buttons as the load leaves them) of Cliente on M-CAC (F) with Lineas
    ''' (article|description|quantity|price), each entered as the user enters it (Graba_Detalle); once the
    ''' grid has its first line, the status line no longer says it has none. Gives its number, the one the
    ''' screen proposes; the note and the counters it moves go at the test's end (Deshacer).
    ''' </summary>
    Friend Function Albaran_Nuevo(F As FR_MANT, Deshacer As Deshacer, Cliente As String, ParamArray Lineas() As String) As String
        Deshacer.Contadores()
        ScreensTests.Paso(F, "Tb_Consulta")
        ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
        ScreensTests.Paso(F, "Boton_Click", F.Boton("HER-ALT"), EventArgs.Empty)
        Dim Numero As String = F.Texto("NUMCAC").Text
        Deshacer.Documento_Hecho("CAC", "DAC", "ALB", "0", Numero)
        F.Texto("CLICAC").Text = Cliente
        For Each Linea As String In Lineas
            Linea_Tecleada(F, Linea)
            ScreensTests.Paso(F, "Graba_Detalle", F.Gi("DAC"), True, True)
        Next
        Return Numero
    End Function

    ''' <summary>
    ''' A line added to the note's grid on M-CAC (F) and typed (article|description|quantity|price), not yet
    ''' entered. Once the grid has its first line, the status line no longer says it has none.
    ''' </summary>
    Friend Sub Linea_Tecleada(F As FR_MANT, Linea As String)
        Dim V() As String = Linea.Split("|"c)
        ScreensTests.Paso(F, "Inserta_Linea", F.Gi("DAC"))
        Assert.DoesNotContain("No hay líneas", F.Msg2.Text)
        F.Texto("CODDAC").Text = V(0) : F.Texto("DESDAC").Text = V(1) : F.Texto("CANDAC").Text = V(2) : F.Texto("PREDAC").Text = V(3)
    End Sub

End Module
