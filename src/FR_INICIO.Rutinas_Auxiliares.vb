Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Parámetro ULTAPE, último ejercicio abierto y no cerrado en contabilidad: el año del último
    ''' asiento de apertura (concepto 98 de DAS), o 2050 si no hay ninguno, como lo deja también el
    ''' trigger TR_DAS_UPD.
    ''' </summary>
    Private Sub Check_UltApe()
        Dim Ds As DataSet
        Dim Ano As Integer = 2050
        Ds = Sel("SELECT MAX(FECDAS) FROM DAS WHERE CONDAS = 98", "", "", False, False, "", "", False)
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 AndAlso IsDate(Ds.Tables(0).Rows(0)(0)) Then
            Ano = Year(Ds.Tables(0).Rows(0)(0))
        End If
        Sql_Valores("", "UPDATE PAR SET VALPAR = @P1 WHERE CODPAR = 'ULTAPE'", CStr(Ano))
    End Sub

    Private Function Existe_Fpa(ByVal Codigo As Object) As Boolean
        Dim Ds As DataSet = Sel_Valores("", "SELECT CODFPA FROM FPA WHERE CODFPA = @P1", Codigo)
        Return Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0
    End Function

    ''' <summary>
    ''' Empresas Access: el usuario y la contraseña de la entrada tienen que estar en la tabla USU de
    ''' su BRALETRO.MDB.
    ''' </summary>
    Private Function Valida_Usuario_Access() As Boolean
        Dim Ds As DataSet
        Ds = Sel_Valores(Genera_Cnn("BRALETRO.MDB", ""), "SELECT CODUSU FROM USU WHERE CODUSU = @P1 AND PASUSU = @P2", Glo_Usu, Glo_Pass)
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then Return True
        MsgBox("Usuario no autorizado")
        Return False
    End Function

    ''' <summary>
    ''' Con el parámetro FICHAUT, al entrar se abre la pantalla de fichaje U-PIST-CLU. Su reloj
    ''' repasa también las tareas programadas, que el inicio aún no ha cargado.
    ''' </summary>
    Private Sub Fichaje_Automatico()
        Carga_Tareas()
        Abre_Pantalla("U-PIST-CLU", "", True, True)
    End Sub

    ''' <summary>
    ''' Tabla INMM (amortización mensual de cada inmovilizado por año): a cada elemento de INM le
    ''' faltan los años de su plan de dotaciones IMPINM_n (año ANOINM + n - 1), desde el n Desde;
    ''' cada uno se reparte en doce meses y diciembre lleva el resto del redondeo.
    ''' </summary>
    Private Sub Comprueba_Amortizacion(ByVal Desde As Integer)
        Dim Ds As DataSet
        Dim Existe As DataSet
        Dim Importe As Double, Mes As Double
        Dim Ano As Integer
        Dim N As Integer

        Ds = Sel("SELECT * FROM INM", "", "", False, False, "", "", False)
        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Inm As DataRow In Ds.Tables(0).Rows
            For N = Desde To 50
                If Ds.Tables(0).Columns.IndexOf("IMPINM_" & N) = -1 Then Continue For
                Importe = Valor(Inm("IMPINM_" & N))
                If Importe = 0 Then Continue For
                Ano = Valor(Inm("ANOINM")) + N - 1
                Existe = Sel_Valores("", "SELECT CODINMM FROM INMM WHERE CODINMM = @P1 AND ANOINMM = @P2", Trim(Cadena(Inm("CODINM"))), Ano)
                If Existe.Tables.Count = 0 OrElse Existe.Tables(0).Rows.Count > 0 Then Continue For
                Mes = Math.Round(Importe / 12, 2)
                Sql_Valores("", "INSERT INTO INMM (CODINMM, ANOINMM, M01INMM, M02INMM, M03INMM, M04INMM, M05INMM, M06INMM, M07INMM, M08INMM, M09INMM, M10INMM, M11INMM, M12INMM) " &
                            "VALUES (@P1, @P2, @P3, @P4, @P5, @P6, @P7, @P8, @P9, @P10, @P11, @P12, @P13, @P14)",
                            Trim(Cadena(Inm("CODINM"))), Ano, Mes, Mes, Mes, Mes, Mes, Mes, Mes, Mes, Mes, Mes, Mes, Math.Round(Importe - Mes * 11, 2))
            Next
        Next
    End Sub

End Class
