Imports System.Reflection
Imports System.Windows.Forms
Imports Prinerex

' Shared by the tests that run the program's jobs.

''' <summary>
''' The text of each message box the program shows while it lives; a question that holds one of Si is
''' answered Yes, each other box is closed at once.
''' </summary>
Friend Class Mensajes_Del_Programa
    Implements IDisposable

    Public ReadOnly Textos As New List(Of String)
    Private ReadOnly Si() As String
    Private WithEvents Reloj As New Timer With {.Interval = 100}

    Public Sub New(ParamArray Si() As String)
        Me.Si = Si
        Reloj.Start()
    End Sub

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
        For Each F As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If F.GetType().Name.Contains("MessageBox") Then
                Dim Texto As String = CStr(F.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F))
                Textos.Add(Texto)
                If Si.Any(Function(P) Texto.Contains(P)) Then F.DialogResult = DialogResult.Yes Else F.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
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
        ' The key columns of each table, as the start builds Clv from CONFIG's FIC (Comun_Publico.4.vb).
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

End Module
