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

End Class
