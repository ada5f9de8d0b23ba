Imports Prinerex

' Scripted FUN- instructions (Procesa_Funcion and its groups _01 to _05 and _XX), called as a
' screen's actions call them. Values come back as the result; loop data is read through !D-.
Public Class ProcesaFuncionTests

    Public Sub New()
        ' As an unattended run: no message box may stop a test.
        Comun_Publico.Ejecutando_Tarea = True
        Comun_Publico.Depura_Men = False
        Dim Dt As New DataTable("CLI")
        Dt.Columns.Add("CODCLI", GetType(Integer))
        Dt.Columns.Add("NOMCLI", GetType(String))
        Comun_Publico.Fila_Comun = Dt.Rows.Add(7, "ACME")
    End Sub

    ' CALCOPERAC works left to right with no precedence, evaluating nested instructions, and a
    ' division by zero gives 0.
    <Fact>
    Public Sub Calcoperac_Calcula_De_Izquierda_A_Derecha()
        Dim F As New FR_MANT
        Assert.Equal("44", F.Procesa_Funcion("(FUN-CALCOPERAC=12|+|32)"))
        Assert.Equal("18", F.Procesa_Funcion("(FUN-CALCOPERAC=10|-|4|*|(FUN-CALCOPERAC=2|+|!D-CODCLI|-|6))"))
        Assert.Equal("2,5", F.Procesa_Funcion("(FUN-CALCOPERAC=5|/|2)"))
        Assert.Equal("0", F.Procesa_Funcion("(FUN-CALCOPERAC=5|/|0)"))
    End Sub

    ' CALC-FECHA takes days off (-) or adds them (+) to a date, across months and years.
    <Fact>
    Public Sub Calc_Fecha_Quita_O_Pone_Dias()
        Dim F As New FR_MANT
        Assert.Equal("14/02/2024", F.Procesa_Funcion("(FUN-CALC-FECHA=15/03/2024|-|30)"))
        Assert.Equal("05/01/2025", F.Procesa_Funcion("(FUN-CALC-FECHA=06/12/2024|+|30)"))
        Assert.Equal("", F.Procesa_Funcion("(FUN-CALC-FECHA=|-|30)"))
    End Sub

    ' A loop inside a loop, both over LISTA (the shared data): each row of the outer loop runs the
    ' inner loop over every row.
    <Fact>
    Public Sub Bucle_Dentro_De_Un_Bucle_Sobre_La_Lista()
        Dim Dir As String = Carpeta_Nueva("pf")
        Comun_Publico.WsofysPath = Dir
        Comun_Publico.Depura_Fic = True
        Comun_Publico.Ds_Comun = New DataSet
        Comun_Publico.Ds_Comun.Tables.Add("CLI").Columns.Add("CODCLI")
        Comun_Publico.Ds_Comun.Tables(0).Rows.Add(1)
        Comun_Publico.Ds_Comun.Tables(0).Rows.Add(2)
        Try
            Call New FR_MANT().Procesa_Funcion("(FUN-BUCLEDATOS=LISTA|(FUN-BUCLEDATOS=LISTA|(FUN-MENSAJE-01=!D-CODCLI)))")
            Assert.Equal(4, System.Text.RegularExpressions.Regex.Matches(File.ReadAllText(Path.Combine(Dir, "DEPURA.TXT")), "Mensaje: ").Count)
        Finally
            Comun_Publico.Depura_Fic = False
            Comun_Publico.Ds_Comun = Nothing
            Directory.Delete(Dir, True)
        End Try
    End Sub

    ' CONCATENAR joins its data as they are, after evaluating each one (loop data, instructions).
    <Fact>
    Public Sub Concatenar_Une_Los_Datos()
        Dim F As New FR_MANT
        Assert.Equal("Codigo: 7 Nombre: ACME 12345678Z",
                     F.Procesa_Funcion("(FUN-CONCATENAR=Codigo: |!D-CODCLI| Nombre: |!D-NOMCLI| |(FUN-CALCULANIF=12345678))"))
    End Sub

    ' An instruction that no group takes is logged as not existing (no message box in a task)
    ' and comes back as it was written.
    <Fact>
    Public Sub Instruccion_Desconocida_Se_Informa()
        Dim Dir As String = Carpeta_Nueva("pf")
        Comun_Publico.WsofysPath = Dir
        Comun_Publico.Depura_Fic = True
        Try
            Dim F As New FR_MANT
            Assert.Equal("FUN-NOEXISTE-X=1", F.Procesa_Acciones("(FUN-NOEXISTE-X=1)"))
            Assert.Contains("Instrucción no existente: FUN-NOEXISTE-X=1", File.ReadAllText(Path.Combine(Dir, "DEPURA.TXT")))
        Finally
            Comun_Publico.Depura_Fic = False
            Directory.Delete(Dir, True)
        End Try
    End Sub

    ' INSTRUCSQL runs the designer's SQL with the loop data put in; SELECCIONA returns the first
    ' datum of its query, or nothing when there is no row. Company database: PRINEREX_EMPRESA, a
    ' SOFYSSQL.TXT line.
    <Fact>
    Public Sub Instrucsql_Y_Selecciona_Contra_La_Base_De_Datos()
        Dim Ok As Boolean
        Conecta_Empresa()
        Datos.Sql("DROP TABLE PFTEST", "", Ok, False)
        Try
            Dim F As New FR_MANT
            F.Procesa_Funcion("(FUN-INSTRUCSQL=CREATE TABLE PFTEST (CODPFT INT, NOMPFT VARCHAR(30)))")
            F.Procesa_Funcion("(FUN-INSTRUCSQL=INSERT INTO PFTEST (CODPFT, NOMPFT) VALUES (!D-CODCLI, '!D-NOMCLI'))")
            Assert.Equal("ACME", F.Procesa_Funcion("(FUN-SELECCIONA=SELECT NOMPFT FROM PFTEST WHERE CODPFT = !D-CODCLI)"))

            F.Procesa_Funcion("(FUN-INSTRUCSQL=UPDATE PFTEST SET NOMPFT = 'OTRO' WHERE CODPFT = 7)")
            Assert.Equal("OTRO", F.Procesa_Funcion("(FUN-SELECCIONA=SELECT NOMPFT FROM PFTEST WHERE CODPFT = 7)"))
            Assert.Equal("", F.Procesa_Funcion("(FUN-SELECCIONA=SELECT NOMPFT FROM PFTEST WHERE CODPFT = 8)"))
        Finally
            Datos.Sql("DROP TABLE PFTEST", "", Ok, False)
        End Try
    End Sub

    ' ASIGNACION of a number longer than its field (FAMART of M-ART holds 4 characters) in a new
    ' article: the cut number is not the same number, so the user is told it was cut.
    <Fact>
    Public Sub Asignacion_De_Un_Numero_Que_No_Cabe_Avisa()
        Using F As FR_MANT = ScreensTests.Abre("M-ART"), M As New Mensajes_Del_Programa
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Altas")
            F.Procesa_Funcion("(FUN-ASIGNACION=FAMART|12345678)")
            ScreensTests.Paso(F, "Cancelar")
            Assert.Contains(M.Textos, Function(T) T.Contains("12345678") AndAlso T.Contains("ha sido truncado"))
        End Using
    End Sub

    ' AÑADELINEA on a note with no lines, in Modifica (which opens an empty line): only the line entered
    ' is written, no blank line 0 with no article.
    <Fact>
    Public Sub Anadelinea_En_Albaran_Sin_Lineas_Graba_Solo_La_Linea()
        Using D As New Deshacer, F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
            D.Documento_Hecho("CAC", "DAC", "ALB", "0", 990202, True)
            Comun_Publico.Sql_Valores("", "INSERT INTO CAC (DOCCAC, TIPCAC, NUMCAC, CLICAC, FECCAC, ESTCAC, FPACAC, AGECAC, DIECAC) VALUES ('ALB', '0', 990202, 2, @P1, 'P', 1, 1, 1)", Date.Today)
            ScreensTests.Paso(F, "Selecciona", False, "DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = 990202", "", "", "")
            F.Tab.SelectedIndex = 1
            ScreensTests.Paso(F, "Modifica")
            F.Procesa_Funcion("(FUN-AÑADELINEA=DAC)")
            F.Texto("CODDAC").Text = "0004" : F.Texto("DESDAC").Text = "ZUMO DE NARANJA 1 L" : F.Texto("CANDAC").Text = "1" : F.Texto("PREDAC").Text = "1,95"
            ScreensTests.Paso(F, "Graba_Detalle", F.Gi("DAC"), True, True)
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            Assert.Equal("1 0004", String.Join(",", Comun_Publico.Sel_Valores("", "SELECT LINDAC, CODDAC FROM DAC WHERE DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = 990202 ORDER BY LINDAC").Tables(0).Rows.Cast(Of DataRow).Select(Function(R) R(0) & " " & Trim(R(1) & ""))))
            Assert.Empty(M.Textos)
        End Using
    End Sub

    ' GRABALINEA writes only a valid line: on M-CAS a line with no account (an entry with no lines, in
    ' Modifica) is refused with the range's message, as a line with no article, and nothing is written.
    <Fact>
    Public Sub Grabalinea_Rechaza_El_Apunte_Sin_Cuenta()
        Using D As New Deshacer, F As FR_MANT = ScreensTests.Abre("M-CAS"), M As New Mensajes_Del_Programa
            D.Filas("DELETE FROM DAS WHERE TIPDAS = '8' AND ASIDAS = 990202; DELETE FROM CAS WHERE TIPCAS = '8' AND ASICAS = 990202")
            Comun_Publico.Sql_Valores("", "INSERT INTO CAS (TIPCAS, ASICAS, NUMCAS, FECCAS, DIACAS) VALUES ('8', 990202, 0, @P1, 'APU')", Date.Today)
            ScreensTests.Paso(F, "Selecciona", False, "TIPCAS = '8' AND ASICAS = 990202", "", "", "")
            ScreensTests.Paso(F, "Modifica")
            F.Texto("LINDAS").Text = "10" : F.Texto("COADAS").Text = "D" : F.Texto("IMPDAS").Text = "10"
            F.Procesa_Funcion("(FUN-GRABALINEA=DAS)")
            Assert.Equal("<< AVISO >>: CUEDAS valores entre ""-"" y """"", F.Msg2.Text)
            Assert.Equal("0", CStr(Comun_Publico.Sel_Valores("", "SELECT COUNT(*) FROM DAS WHERE TIPDAS = '8' AND ASIDAS = 990202").Tables(0).Rows(0)(0)))
            Assert.Empty(M.Textos)
        End Using
    End Sub

End Class
