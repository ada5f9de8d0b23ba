' Turns the current user's selected order lines into manufacturing orders.
' Comprueba_WCFADPC_WCFAMAT rebuilds the user's WCFAMAT material-needs rows from the selected
' WCFADPC lines. For a plain article it expands the breakdown from Get_Des_All; for a grouped
' article it reads the related DPC component lines. Genera_Ordenes_Segun_WCfaDpc creates CFA
' headers and DF1 lines for selected lines not yet linked, and writes each DF1 key back onto its
' DPC line. It then loads DF2 detail, deletes both work tables for Glo_Usu and prints the range of
' order numbers it created.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#If False Then ' DUPLICADO Texto_Sql: la copia compilada está en FR_MANT.Carga_Co1_Pa1.vb:221-224 (ver README.md)
    Private Shared Function Texto_Sql(ByVal Valor As Object) As String
        Return Convert.ToString(Valor).Replace("'", "''")
    End Function
#End If

    ''' <summary>
    ''' Deletes every WCFAMAT row for the user first, so each NECWCFAMAT total starts fresh instead
    ''' of adding onto a previous run.
    ''' </summary>
    Public Sub Comprueba_WCFADPC_WCFAMAT()
        Dim Codigo As String
        Dim Fila As DataRow
        Dim Fila_Wcfamat As DataRow
        Dim Fila_Wcfadpc As DataRow
        Dim Tb_Aux As DataTable
        Dim Ds_Aux As DataSet
        Dim Ds_Art As DataSet
        Dim Unidades As Double
        Dim Error_Emp As Boolean

        Tb_Aux = New DataTable

        Codigo = "DELETE FROM WCFAMAT WHERE USUWCFAMAT = '" & Texto_Sql(Glo_Usu) & "'"
        Datos.Sql(Codigo, "", False, True)

        Codigo = "SELECT * FROM WCFADPC WHERE USUWCFADPC = '" & Texto_Sql(Glo_Usu) & "' AND SELWCFADPC = 'S' "
        Ds_Aux = Datos.Sel(Codigo, "", "", False, False, "", "", False)
        ' For Each evaluates its collection once, so later reassignments of Ds_Aux inside the loop
        ' do not change which WCFADPC rows are visited.
        For Each Fila In Ds_Aux.Tables(0).Rows

            Codigo = "SELECT CODART, DESART, ISNULL(AGRSNART,'') AS AGRSNART, INVART, ENTART, SALART FROM ART WHERE CODART = '" & Texto_Sql(Fila("CODWCFADPC")) & "'"
            ' Rows(0) expects the article to exist in ART. A null AGRSNART is read as '', so any
            ' value other than 'S' takes the breakdown branch.
            If Datos.Sel(Codigo, "", "", False, False, "", "", False).Tables(0).Rows(0)("AGRSNART") <> "S" Then
                ' Each breakdown row supplies a material code MATDES, its description DESDES and
                ' its quantity per unit CANDES.
                Ds_Aux = Datos.Get_Des_All(Error_Emp, Fila("CODWCFADPC"), "0", "0", "", "*", False)

                For Each Fila_Wcfadpc In Ds_Aux.Tables(0).Rows

                    Ds_Art = Datos.Get_Art(Error_Emp, Fila_Wcfadpc("MATDES"), "INVART,ENTART,SALART", False)
                    ' Only materials with INVART = 'S' get a needs row; all other breakdown
                    ' materials are ignored.
                    If Ds_Art.Tables(0).Rows(0)("INVART") = "S" Then
                        Codigo = "SELECT * FROM WCFAMAT WHERE USUWCFAMAT = '" & Texto_Sql(Glo_Usu) & "' AND CODWCFAMAT = '" & Texto_Sql(Fila_Wcfadpc("MATDES")) & "'"
                        Ds_Aux = Datos.Sel(Codigo, "", "", False, False, "", "", False)
                        ' The first time a material appears, stock is set to ENTART minus SALART,
                        ' for example 120 in and 45 out gives 75. Later appearances reuse the
                        ' saved row, so stock is set once and only the need grows.
                        If Ds_Aux.Tables(0).Rows.Count = 0 Then
                            Fila_Wcfamat = Datos.New_row("WCFAMAT")
                            Fila_Wcfamat("USUWCFAMAT") = Glo_Usu
                            Fila_Wcfamat("CODWCFAMAT") = Fila_Wcfadpc("MATDES")
                            Fila_Wcfamat("DESWCFAMAT") = Fila_Wcfadpc("DESDES")
                            Fila_Wcfamat("EXIWCFAMAT") = Ds_Art.Tables(0).Rows(0)("ENTART") - Ds_Art.Tables(0).Rows(0)("SALART")
                            QuitarNulos(Fila_Wcfamat, True, False, "")
                        Else
                            Fila_Wcfamat = Ds_Aux.Tables(0).Rows(0)
                        End If

                        ' Need is the ordered quantity times the per-unit quantity. For example, 4
                        ' ordered with 2.5 per unit adds 10.
                        Unidades = Fila("CANWCFADPC") * Fila_Wcfadpc("CANDES")
                        Fila_Wcfamat("NECWCFAMAT") += Unidades
                        ' Saving after each addition lets the next lookup for the same material,
                        ' on this or another line, find the accumulated total.
                        Datos.Graba("WCFAMAT", Fila_Wcfamat, "", "", False, "", "", "", "", "")

                    End If
                Next
            Else
                ' Components of a grouped line are the DPC lines whose LINRELDPC points at this
                ' line and whose TEXDPC is 'CODGRUPO=' plus the group code. Only stocked articles
                ' (INVART = 'S') are kept, and ART supplies their stock.
                Codigo = "SELECT CODDPC, DESDPC, CANDPC, ENTART, SALART FROM DPC INNER JOIN ART ON CODDPC = CODART INNER JOIN WCFADPC ON DOCDPC = DOCWCFADPC AND TIPDPC = TIPWCFADPC AND CDCDPC = CDCWCFADPC AND LINRELDPC = LINWCFADPC AND TEXDPC = 'CODGRUPO='+CODWCFADPC WHERE DOCWCFADPC = '" & Texto_Sql(Fila("DOCWCFADPC")) & "' AND TIPWCFADPC = '" & Texto_Sql(Fila("TIPWCFADPC")) & "' AND CDCWCFADPC = " & Fila("CDCWCFADPC") & " AND LINWCFADPC = " & Fila("LINWCFADPC") & " AND INVART = 'S'"
                Ds_Aux = Datos.Sel(Codigo, "", "", False, False, "", "", False)
                For Each Fila_Wcfadpc In Ds_Aux.Tables(0).Rows
                    Codigo = "SELECT * FROM WCFAMAT WHERE USUWCFAMAT = '" & Texto_Sql(Glo_Usu) & "' AND CODWCFAMAT = '" & Texto_Sql(Fila_Wcfadpc("CODDPC")) & "'"
                    Ds_Aux = Datos.Sel(Codigo, "", "", False, False, "", "", False)
                    If Ds_Aux.Tables(0).Rows.Count = 0 Then
                        Fila_Wcfamat = Datos.New_row("WCFAMAT")
                        Fila_Wcfamat("USUWCFAMAT") = Glo_Usu
                        Fila_Wcfamat("CODWCFAMAT") = Fila_Wcfadpc("CODDPC")
                        Fila_Wcfamat("DESWCFAMAT") = Fila_Wcfadpc("DESDPC")
                        Fila_Wcfamat("EXIWCFAMAT") = Fila_Wcfadpc("ENTART") - Fila_Wcfadpc("SALART")
                        QuitarNulos(Fila_Wcfamat, True, False, "")
                    Else
                        Fila_Wcfamat = Ds_Aux.Tables(0).Rows(0)
                    End If

                    ' The component line's own CANDPC is added as it stands, with no
                    ' multiplication by the line's CANWCFADPC.
                    Unidades = Fila_Wcfadpc("CANDPC")
                    Fila_Wcfamat("NECWCFAMAT") += Unidades
                    Datos.Graba("WCFAMAT", Fila_Wcfamat, "", "", False, "", "", "", "", "")
                Next

            End If
        Next
    End Sub

    Public Sub Genera_Ordenes_Segun_WCfaDpc()
        Dim Codigo As String
        Dim Inc As Integer
        Dim Fila_Wcfadpc As DataRow
        Dim Fila_Df1 As DataRow
        Dim Fila_Cfa As DataRow = Nothing
        Dim Fila_Dpc As DataRow
        Dim Fila_Df2 As DataRow
        Dim Tb As DataSet
        Dim Tb_Cab As DataSet
        Dim Tb_Aux As DataSet
        Dim Num_Min_Cfa As Integer
        Dim Num_Max_Cfa As Integer
        Dim Error_Emp As Boolean

        ' Both counters at 0 mean no order was used yet. Num_Min_Cfa = 0 also marks the first
        ' pass, which decides whether group mode opens a new header.
        Num_Min_Cfa = 0
        Num_Max_Cfa = 0

        Rarena()

        ' Checks at most once whether any article has AGRSNART = 'S', and appends "|AGRSNART=S" or
        ' "|AGRSNART=N" to Accesos_Varios. The later tests only look for the substring
        ' "AGRSNART=S".
        If InStr(Accesos_Varios, "AGRSNART", CompareMethod.Binary) = 0 Then
            Codigo = "SELECT TOP 1 CODART FROM ART WHERE AGRSNART = 'S'"
            Tb_Aux = Datos.Sel(Codigo, "", "", False, False, "", "", False)
            If Tb_Aux.Tables(0).Rows.Count = 0 Then
                Accesos_Varios &= "|AGRSNART=N"
            Else
                Accesos_Varios &= "|AGRSNART=S"
            End If
        End If

        ' Skips lines whose DPC line already carries a DF1 link (DF1CDPC null or 0 means not
        ' linked), so rerunning does not create duplicate orders. The DIX/DIY/DIZ values are
        ' fetched for copying into DF1.
        Codigo = "SELECT WCFADPC.*, DIXDPC, DIYDPC, DIZDPC FROM WCFADPC INNER JOIN DPC ON DOCWCFADPC = DOCDPC AND TIPWCFADPC = TIPDPC AND CDCWCFADPC = CDCDPC AND LINWCFADPC = LINDPC WHERE USUWCFADPC = '" & Texto_Sql(Glo_Usu) & "' AND SELWCFADPC = 'S' AND ISNULL(DF1CDPC,0) = 0"
        Tb = Datos.Sel(Codigo, "", "", False, False, "", "", False)
        For Each Fila_Wcfadpc In Tb.Tables(0).Rows
            Tb_Cab = Datos.Get_Cab(Error_Emp, Fila_Wcfadpc("DOCWCFADPC"), Fila_Wcfadpc("TIPWCFADPC"), Fila_Wcfadpc("CDCWCFADPC"), "E", "*", False)

            ' With FORNVELA, the line is appended to an existing order that is not in state 'X'
            ' and already has a DF1 line for the same article. This only happens when that order
            ' has no DF3 and no DF5 rows. Only the first matching order is checked. Inc then
            ' continues from that order's highest LINDF1.
            If Empresa("FORNVELA") Then
                Codigo = "SELECT CFA.* FROM CFA INNER JOIN DF1 ON DOCCFA = DOCDF1 AND TIPCFA = TIPDF1 AND NUMCFA = CFADF1 WHERE ESTCFA <> 'X' AND CODDF1 = '" & Texto_Sql(Fila_Wcfadpc("CODWCFADPC")) & "'"
                Tb_Aux = Datos.Sel(Codigo, "", "", False, False, "", "", False)
                If Tb_Aux.Tables(0).Rows.Count > 0 Then
                    If Datos.Sel("SELECT COUNT(*) FROM DF3 WHERE DOCDF3 = '" & Texto_Sql(Tb_Aux.Tables(0).Rows(0)("DOCCFA")) & "' AND TIPDF3 = '" & Texto_Sql(Tb_Aux.Tables(0).Rows(0)("TIPCFA")) & "' AND CFADF3 = '" & Texto_Sql(Tb_Aux.Tables(0).Rows(0)("NUMCFA")) & "'", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) = 0 Then
                        If Datos.Sel("SELECT COUNT(*) FROM DF5 WHERE DOCDF5 = '" & Texto_Sql(Tb_Aux.Tables(0).Rows(0)("DOCCFA")) & "' AND TIPDF5 = '" & Texto_Sql(Tb_Aux.Tables(0).Rows(0)("TIPCFA")) & "' AND CFADF5 = '" & Texto_Sql(Tb_Aux.Tables(0).Rows(0)("NUMCFA")) & "'", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) = 0 Then
                            Fila_Cfa = Tb_Aux.Tables(0).Rows(0)
                            Inc = Datos.Max_Campo("DF1", "LINDF1", "DOCDF1 = '" & Texto_Sql(Fila_Cfa("DOCCFA")) & "' AND TIPDF1 = '" & Texto_Sql(Fila_Cfa("TIPCFA")) & "' AND CFADF1 = " & Fila_Cfa("NUMCFA"), "")
                            GoTo Salta_inc_0
                        End If
                    End If
                End If
            End If


            If Num_Min_Cfa = 0 Or InStr(Accesos_Varios, "AGRSNART=S", CompareMethod.Binary) = 0 Then
                Fila_Cfa = Datos.New_row("CFA")
                Fila_Cfa("DOCCFA") = Par("FABTIPORD")
                Fila_Cfa("TIPCFA") = "0"
                Fila_Cfa("NUMCFA") = Contador_Acu(Error_Emp, "", "G", 96, "", "", "", "", "", "", "")
                Fila_Cfa("ESTCFA") = "P"
                Fila_Cfa("FECCFA") = Date.Today
                Fila_Cfa("HORCFA") = Valor_00(Dato_Especial("!HORA", "", "", True, "", "", "", "", 0))

                ' The value "!P-WAL" in CFAALMORI means the origin warehouse is taken from the WAL
                ' parameter.
                If Par("CFAALMORI") = "!P-WAL" Then
                    Fila_Cfa("ORICFA") = Par("WAL")
                Else
                    Fila_Cfa("ORICFA") = Par("CFAALMORI")
                End If
                Fila_Cfa("DESCFA") = Par("WAL")
                Fila_Cfa("EMPCFA") = Glo_Usu
                Fila_Cfa("TXTCFA") = ""
                Fila_Cfa("PROCFA") = 999999

                ' Only without group mode does a header belong to a single source line, so only
                ' then are the customer and source line keys recorded on it.
                If InStr(Accesos_Varios, "AGRSNART=S", CompareMethod.Binary) = 0 Then
                    Fila_Cfa("CLICFA") = Tb_Cab.Tables(0).Rows(0)("CLICPC")
                    Fila_Cfa("DO1CFA") = Fila_Wcfadpc("DOCWCFADPC")
                    Fila_Cfa("TI1CFA") = Fila_Wcfadpc("TIPWCFADPC")
                    Fila_Cfa("CD1CFA") = Fila_Wcfadpc("CDCWCFADPC")
                    Fila_Cfa("LI1CFA") = Fila_Wcfadpc("LINWCFADPC")
                End If

                QuitarNulos(Fila_Cfa, True, False, "")
                Datos.Graba("CFA", Fila_Cfa, "A", "", False, "", "", "", "", "")
                ' Resetting Inc makes the first DF1 line of a new order 10.
                Inc = 0
            End If

Salta_inc_0:
            ' Num_Max_Cfa always ends as the last order used, which is the upper bound of the
            ' printed range.
            If Num_Min_Cfa = 0 Then Num_Min_Cfa = Fila_Cfa("NUMCFA")
            Num_Max_Cfa = Fila_Cfa("NUMCFA")
            Inc += 10

            Fila_Df1 = Datos.New_row("DF1")
            Fila_Df1("DOCDF1") = Fila_Cfa("DOCCFA")
            Fila_Df1("TIPDF1") = Fila_Cfa("TIPCFA")
            Fila_Df1("CFADF1") = Fila_Cfa("NUMCFA")
            Fila_Df1("LINDF1") = Inc
            Fila_Df1("FECDF1") = Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
            Fila_Df1("CODDF1") = Fila_Wcfadpc("CODWCFADPC")
            Fila_Df1("DESDF1") = Fila_Wcfadpc("DESWCFADPC")
            Fila_Df1("ALMDF1") = Par("WAL")
            Fila_Df1("CANDF1") = Fila_Wcfadpc("CANWCFADPC")
            Fila_Df1("DIXDF1") = Fila_Wcfadpc("DIXDPC")
            Fila_Df1("DIYDF1") = Fila_Wcfadpc("DIYDPC")
            Fila_Df1("DIZDF1") = Fila_Wcfadpc("DIZDPC")

            QuitarNulos(Fila_Df1, True, False, "")
            Datos.Graba("DF1", Fila_Df1, "A", "", False, "", "", "", "", "")

            ' Writing the new DF1 key onto the DPC line, restricted to those four fields, is what
            ' lets the filter above exclude this line next time.
            Tb_Aux = Datos.Get_Det(Error_Emp, Fila_Wcfadpc("DOCWCFADPC"), Fila_Wcfadpc("TIPWCFADPC"), Fila_Wcfadpc("CDCWCFADPC"), Fila_Wcfadpc("LINWCFADPC"), "E", "*", False)
            Fila_Dpc = Tb_Aux.Tables(0).Rows(0)
            Fila_Dpc("DF1DDPC") = Fila_Df1("DOCDF1")
            Fila_Dpc("DF1TDPC") = Fila_Df1("TIPDF1")
            Fila_Dpc("DF1CDPC") = Fila_Df1("CFADF1")
            Fila_Dpc("DF1LDPC") = Fila_Df1("LINDF1")
            QuitarNulos(Fila_Dpc, True, False, "")
            Datos.Graba("DPC", Fila_Dpc, "S", "", False, "", "DF1DDPC,DF1TDPC,DF1CDPC,DF1LDPC", "", "", "")

            If InStr(Accesos_Varios, "AGRSNART=S", CompareMethod.Binary) = 0 Then
                ' The DPC line is assigned to the form field Fila_Comun immediately before the
                ' escandallo load. The header totals are then refreshed through Actualiza_Cfa.
                Fila_Comun = Fila_Dpc
                Df1_Df2_Carga_Escandallo(Fila_Cfa("DOCCFA"), Fila_Cfa("TIPCFA"), Fila_Cfa("NUMCFA"), Par("WAL"), "", IdPantalla, 0)
                Actualiza_Cfa(Fila_Cfa("DOCCFA"), Fila_Cfa("TIPCFA"), Fila_Cfa("NUMCFA"), 0)
            Else
                'Tendemos que separar el grupo lo gudaríamos un una tabla
                Codigo = "SELECT * FROM DPC WHERE DOCDPC = '" & Texto_Sql(Fila_Wcfadpc("DOCWCFADPC")) & "' AND TIPDPC = '" & Texto_Sql(Fila_Wcfadpc("TIPWCFADPC")) & "' AND CDCDPC = '" & Texto_Sql(Fila_Wcfadpc("CDCWCFADPC")) & "' AND LINRELDPC = " & Fila_Wcfadpc("LINWCFADPC")
                ' In group mode, the components related to this line through LINRELDPC are copied
                ' one by one into DF2 lines under the same order.
                Tb_Aux = Datos.Sel(Codigo, "", "", False, False, "", "", False)
                For Each Fila_Dpc In Tb_Aux.Tables(0).Rows
                    Fila_Df2 = Datos.New_row("DF2")
                    Fila_Df2("DOCDF2") = Fila_Cfa("DOCCFA")
                    Fila_Df2("TIPDF2") = Fila_Cfa("TIPCFA")
                    Fila_Df2("CFADF2") = Fila_Cfa("NUMCFA")

                    ' Each DF2 line number is the current highest plus 10, for example 30 becomes
                    ' 40. The query is repeated for every row, and each row is saved before the
                    ' next one is numbered.
                    Fila_Df2("LINDF2") = 10 + Datos.Max_Campo("DF2", "LINDF2", "DOCDF2='" & Texto_Sql(Fila_Df2("DOCDF2")) & "' AND TIPDF2 ='" & Texto_Sql(Fila_Df2("TIPDF2")) & "' AND CFADF2 = " & Fila_Df2("CFADF2"), "")

                    Fila_Df2("CODDF2") = Fila_Dpc("CODDPC")
                    Fila_Df2("CANDF2") = Fila_Dpc("CANDPC")
                    Fila_Df2("PESDF2") = Fila_Dpc("PESDPC")
                    Fila_Df2("ALMDF2") = Par("WAL")
                    Fila_Df2("FECDF2") = Glo_Hoy
                    Fila_Df2("HORDF2") = Hora()
                    Fila_Df2("PREDF2") = Fila_Dpc("UPCDPC")
                    Fila_Df2("DESDF2") = Fila_Dpc("DESDPC")
                    ' DF1DF2 stores the group article code, so each DF2 component can be traced
                    ' back to its group.
                    Fila_Df2("DF1DF2") = Fila_Wcfadpc("CODWCFADPC")

                    QuitarNulos(Fila_Df2, True, False, "")
                    Datos.Graba("DF2", Fila_Df2, "A", "", False, "", "", "", "", "")
                Next
                ' The header is refreshed once, after all components of this line have been
                ' written.
                Actualiza_Cfa(Fila_Cfa("DOCCFA"), Fila_Cfa("TIPCFA"), Fila_Cfa("NUMCFA"), 0)
            End If
        Next

        ' Both work tables are cleared for the user whether or not any order was created.
        Codigo = "DELETE FROM WCFADPC WHERE USUWCFADPC = '" & Texto_Sql(Glo_Usu) & "'"
        Datos.Sql(Codigo, "", False, True)

        Codigo = "DELETE FROM WCFAMAT WHERE USUWCFAMAT = '" & Texto_Sql(Glo_Usu) & "'"
        Datos.Sql(Codigo, "", False, True)

        ' The range is printed as "min:max" on {CFA.NUMCFA}, for example 1500:1502, with the
        ' number of copies taken from TextoText("COPIAS").
        If Num_Min_Cfa = 0 And Num_Max_Cfa = 0 Then
            MsgBox("No se generó ninguna orden de fabricación")
        Else
            MsgBox("Se ha generado desde la orden de fabricación número :" & Num_Min_Cfa & " hasta la " & Num_Max_Cfa)
            Imprime("CFA*.RPT", Quita_and(Construct(Num_Min_Cfa & ":" & Num_Max_Cfa, "{CFA.NUMCFA}", "N", True)), "", "", "", "", TextoText("COPIAS"), False, "", "", "", False, -1)
        End If
        Rnormal()

    End Sub

End Class
