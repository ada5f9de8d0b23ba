Partial Module Comun_Publico

    '------------------------------------------------------------------------------------------------------------
    '-- RECOGIDA DE TICKETS DE BALANZAS (BIZERBA, DIBAL, EPELSA)
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' PLU especial de balanza: su TE1ART empieza por "NO COBRADO" o por "CLIENTE:". No es una
    ''' venta y su línea no se graba.
    ''' </summary>
    Public Function Plu_Especial(ByVal Te1Art As String) As Boolean
        Return Mid(Cadena(Te1Art), 1, 10) = "NO COBRADO" Or Mid(Cadena(Te1Art), 1, 8) = "CLIENTE:"
    End Function

    ''' <summary>
    ''' Partes de fabricación de lo vendido entre FecIni y FecFin: los artículos de las líneas de
    ''' albarán/ticket (CAC/DAC) que tienen escandallo (CES) con tipo de parte (CFACES) se suman por
    ''' tipo de parte y almacén, y cada grupo da una cabecera CFA con una línea DF1 por artículo.
    ''' </summary>
    Public Sub Genera_Cfa_Ces(ByVal FecIni As String, ByVal FecFin As String, ByVal IdPantalla As Short)
        Dim Ds As DataSet
        Dim Cab As DataRow = Nothing
        Dim Lin As DataRow
        Dim Grupo As String = ""
        Dim Linea As Integer
        Dim Sin_Contador As Boolean

        If Not IsDate(FecIni) Or Not IsDate(FecFin) Then Exit Sub
        Ds = Sel_Valores("", "SELECT X.CFACES, ALMDAC, CODDAC, MAX(DESDAC) AS DESDAC, SUM(CANDAC) AS CANTIDAD, SUM(PESDAC) AS PESO " &
                         "FROM CAC INNER JOIN DAC ON DOCDAC = DOCCAC AND TIPDAC = TIPCAC AND CDCDAC = NUMCAC " &
                         "INNER JOIN (SELECT ARTCES, MAX(CFACES) AS CFACES FROM CES WHERE ISNULL(CFACES,'') <> '' GROUP BY ARTCES) X ON X.ARTCES = CODDAC " &
                         "WHERE FECCAC >= @P1 AND FECCAC <= @P2 AND ISNULL(ESTCAC,'') <> 'X' " &
                         "GROUP BY X.CFACES, ALMDAC, CODDAC ORDER BY X.CFACES, ALMDAC, CODDAC", CDate(FecIni), CDate(FecFin))
        If Ds.Tables.Count = 0 Then Exit Sub

        For Each Fila As DataRow In Ds.Tables(0).Rows
            If Valor(Fila("CANTIDAD")) = 0 And Valor(Fila("PESO")) = 0 Then Continue For
            If Grupo <> Cadena(Fila("CFACES")) & "|" & Cadena(Fila("ALMDAC")) Then
                If Cab IsNot Nothing Then Actualiza_Cfa(Cab("DOCCFA"), Cab("TIPCFA"), Cab("NUMCFA"), 0)
                Grupo = Cadena(Fila("CFACES")) & "|" & Cadena(Fila("ALMDAC"))
                Cab = Datos.New_row("CFA")
                Cab("DOCCFA") = Fila("CFACES")
                Cab("TIPCFA") = "0"
                Cab("NUMCFA") = Contador_Acu(Sin_Contador, "", "G", 96)
                Cab("ESTCFA") = "P"
                Cab("FECCFA") = CDate(FecFin)
                Cab("ORICFA") = Fila("ALMDAC")
                Cab("DESCFA") = Fila("ALMDAC")
                Cab("EMPCFA") = Glo_Usu
                Cab("TXTCFA") = "Desde " & FecIni & " hasta " & FecFin
                QuitarNulos(Cab)
                Datos.Graba("CFA", Cab, "A")
                Linea = 0
                If IdPantalla > 0 Then
                    Forms(IdPantalla).Panta.Msg2.Text = "Parte " & Cab("DOCCFA") & "-" & Cab("NUMCFA")
                    Application.DoEvents()
                End If
            End If
            Linea = Linea + 10
            Lin = Datos.New_row("DF1")
            Lin("DOCDF1") = Cab("DOCCFA")
            Lin("TIPDF1") = Cab("TIPCFA")
            Lin("CFADF1") = Cab("NUMCFA")
            Lin("LINDF1") = Linea
            Lin("FECDF1") = Cab("FECCFA")
            Lin("CODDF1") = Fila("CODDAC")
            Lin("DESDF1") = Fila("DESDAC")
            Lin("ALMDF1") = Fila("ALMDAC")
            Lin("CANDF1") = Valor(Fila("CANTIDAD"))
            Lin("PESDF1") = Valor(Fila("PESO"))
            QuitarNulos(Lin)
            Datos.Graba("DF1", Lin, "A")
        Next
        If Cab IsNot Nothing Then Actualiza_Cfa(Cab("DOCCFA"), Cab("TIPCFA"), Cab("NUMCFA"), 0)
    End Sub

    ''' <summary>
    ''' Tras recoger tickets: da de alta las cajas (CAJM) y los empleados (USU) que aparecen en los
    ''' tickets (CAJCAC, EMPCAC) y aún no existen. Los empleados así creados llevan una contraseña
    ''' aleatoria: no sirven para entrar en el programa.
    ''' </summary>
    Public Sub Crea_Empleados_Cajas()
        Dim Ds As DataSet

        Ds = Sel_Valores("", "SELECT DISTINCT CAJCAC FROM CAC WHERE CAJCAC IS NOT NULL AND CAJCAC NOT IN (SELECT CODCAJM FROM CAJM)")
        If Ds.Tables.Count > 0 Then
            For Each Fila As DataRow In Ds.Tables(0).Rows
                Sql_Valores("", "INSERT INTO CAJM (CODCAJM, NOMCAJM) VALUES (@P1, @P2)", Fila("CAJCAC"), "CAJA " & Cadena(Fila("CAJCAC")))
            Next
        End If

        Ds = Sel_Valores("", "SELECT DISTINCT EMPCAC FROM CAC WHERE ISNULL(EMPCAC,'') <> '' AND EMPCAC NOT IN (SELECT CODUSU FROM USU)")
        If Ds.Tables.Count > 0 Then
            For Each Fila As DataRow In Ds.Tables(0).Rows
                Sql_Valores("", "INSERT INTO USU (CODUSU, NOMUSU, PASUSU) VALUES (@P1, @P2, @P3)", Trim(Cadena(Fila("EMPCAC"))),
                            "EMPLEADO " & Trim(Cadena(Fila("EMPCAC"))), Mid(Guid.NewGuid.ToString("N"), 1, 8))
            Next
        End If
    End Sub

End Module
