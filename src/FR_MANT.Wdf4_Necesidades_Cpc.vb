' Builds and applies a per-user work list of DF4 task lines, and assembles a material-needs
' dataset. Carga_Wdf4 fills WDF4 for the current user from open DF4 lines with composed
' observation text, and Graba_Wdf4 reads back the rows whose FTRAWDF4 has been filled in, closes
' the original DF4 line and opens or reuses one for the new code before clearing WDF4. So
' Carga_Wdf4 must run, and FTRAWDF4 be set, before Graba_Wdf4 does anything. Necesidades_Cpc
' defines the empty L68 table and hands it to Necesidades_Cpc_Recursiva to populate. TextoSql
' quote-escapes every string value spliced into the SQL.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rebuilds the current user's WDF4 list from scratch, so rows from an earlier load never mix
    ''' with this one; empty filter strings disable their filter.
    ''' </summary>
    Public Sub Carga_Wdf4(ArtIni As String, ArtFin As String, CodTraIni As String, Observaciones As String, QueUsuario As String)
        Dim Linea As Integer

        Datos.Sql("DELETE FROM WDF4 WHERE USUWDF4 = '" & TextoSql(Glo_Usu) & "'")
        Dim Dt1 As DataSet
        Dim Dt2 As DataSet
        Dim Dr1 As DataRow
        Dim Dr2 As DataRow


        Dim Qwhe As String
        Dim Gra As Boolean
        Dim Obs As String

        Qwhe = ""
        If QueUsuario <> "" Then
            Qwhe = Qwhe & " AND USUINIDF4= '" & Replace(QueUsuario, "'", "''") & "'"
        End If
        If CodTraIni <> "" Then
            Qwhe = Qwhe & " AND CODTRADF4 = '" & Replace(Cadena(CodTraIni), "'", "''") & "' "
        End If

        ' Only DF4 lines in state D whose CFA header is not in state X are listed; NOMCLI and
        ' NUMCPC come back as '' and 0 when the outer joins find nothing, so the checks below need
        ' no null test.
        Dt1 = Datos.Sel("SELECT DF4.*, DESART, ISNULL(NOMCLI,'') AS NOMCLI, ISNULL(NUMCPC,0) AS NUMCPC FROM DF4 INNER JOIN CFA ON DOCDF4 = DOCCFA AND TIPDF4 = TIPCFA AND CFADF4 = NUMCFA INNER JOIN ART ON DF1DF4 = CODART LEFT OUTER JOIN CLI ON CLICFA = CODCLI LEFT OUTER JOIN CPC ON DO1CFA = DOCCPC AND TI1CFA = TIPCPC AND CD1CFA = NUMCPC WHERE ESTCFA <> 'X' AND ESTDF4 = 'D' " & Construct(ArtIni & ":" & ArtFin, "DF1DF4", "A") & Qwhe & " ORDER BY " & Par("ORDWDF4"))
        Linea = 0
        For Each Dr1 In Dt1.Tables(0).Rows
            Gra = True
            Obs = ""
            ' A nonzero CPC number prefixes the text using the mask 0000000 and a trailing space.
            If Dr1("NUMCPC") <> 0 Then
                Obs = formato(Dr1("NUMCPC"), "0000000", 0) & " "
            End If
            ' Looks up the matching DF1 line to get its dimensions and description; without one,
            ' the article description from ART is used instead.
            Dt2 = Datos.Sel("SELECT * FROM DF1 WHERE DOCDF1 = '" & TextoSql(Dr1("DOCDF4")) & "' AND TIPDF1 = '" & TextoSql(Dr1("TIPDF4")) & "' AND CFADF1 = " & Dr1("CFADF4") & " AND CODDF1 = '" & TextoSql(Dr1("DF1DF4")) & "'")
            If Dt2.Tables(0).Rows.Count > 0 Then
                If Dt2.Tables(0).Rows(0)("DIXDF1") <> 0 Then
                    ' Picks the mk_edit mode by whether both DIXDF1 and DIYDF1 are whole numbers,
                    ' e.g. 3 and 2 take mode N while 3.5 and 2 take mode 1.
                    If Int(Dt2.Tables(0).Rows(0)("DIXDF1")) = Dt2.Tables(0).Rows(0)("DIXDF1") And Int(Dt2.Tables(0).Rows(0)("DIYDF1")) = Dt2.Tables(0).Rows(0)("DIYDF1") Then
                        Obs = Obs & Mid("(" & mk_edit("N", Dt2.Tables(0).Rows(0)("DIXDF1")) & "x" & mk_edit("N", Dt2.Tables(0).Rows(0)("DIYDF1")) & ") " & Dt2.Tables(0).Rows(0)("DESDF1") & " " & Cadena(Dr1("OBSDF4")) & " " & Dr1("NOMCLI"), 1, 65)
                    Else
                        Obs = Obs & Mid("(" & mk_edit("1", Dt2.Tables(0).Rows(0)("DIXDF1")) & "x" & mk_edit("1", Dt2.Tables(0).Rows(0)("DIYDF1")) & ") " & Dt2.Tables(0).Rows(0)("DESDF1") & " " & Cadena(Dr1("OBSDF4")) & " " & Dr1("NOMCLI"), 1, 65)
                    End If
                Else
                    ' Every branch cuts its own part to 65 characters, but the CPC prefix sits
                    ' outside that cut, so Obs can reach 73 characters.
                    Obs = Obs & Mid(Dt2.Tables(0).Rows(0)("DESDF1") & " " & Cadena(Dr1("OBSDF4")) & " " & Dr1("NOMCLI"), 1, 65)
                End If
            Else
                Obs = Obs & Mid(Dr1("DESART") & " " & Cadena(Dr1("OBSDF4")) & " " & Dr1("NOMCLI"), 1, 65)
            End If
            ' The text filter is tested against the finished Obs, so it can match the CPC number,
            ' description, DF4 observation or client name.
            If Observaciones <> "" Then
                If InStr(Obs, Observaciones) = 0 Then
                    Gra = False
                End If
            End If
            If Gra = True Then
                Dr2 = Datos.New_row("WDF4")
                Dr2("USUWDF4") = Glo_Usu
                ' Line numbers go 10, 20, 30 in the order given by the ORDWDF4 parameter.
                Linea = Linea + 10

                Dr2("LINWDF4") = Linea
                Dr2("DOCDF4WDF4") = Dr1("DOCDF4")
                Dr2("TIPDF4WDF4") = Dr1("TIPDF4")
                Dr2("CFADF4WDF4") = Dr1("CFADF4")
                Dr2("LINDF4WDF4") = Dr1("LINDF4")
                Dr2("DF1DF4WDF4") = Dr1("DF1DF4")
                Dr2("ITRAWDF4") = Dr1("CODTRADF4")
                Dr2("OBSWDF4") = Obs
                QuitarNulos(Dr2, True)
                Datos.Graba("WDF4", Dr2, "A", "")

            End If
        Next

    End Sub


    ''' <summary>
    ''' Applies the user's edits: only WDF4 rows with a nonempty FTRAWDF4 are processed, and all the
    ''' user's WDF4 rows are deleted at the end.
    ''' </summary>
    Public Sub Graba_Wdf4(UsuarioInicia As String)
        Dim Dr1 As DataRow
        Dim Dr As DataRow = Nothing
        Dim Dt1 As DataSet
        Dim Dt As DataSet
        Dim Dt2 As DataSet
        Dim Qy1 As String = ""
        Dim Qy2 As String = ""


        Dt1 = Datos.Sel("SELECT * FROM WDF4 WHERE USUWDF4 = '" & TextoSql(Glo_Usu) & "' AND FTRAWDF4 <> ''")
        For Each Dr1 In Dt1.Tables(0).Rows
            ' An empty ITRAWDF4 or LINDF4WDF4 drops that condition, widening the match to any code
            ' or line of the document.
            If Nada(Dr1("ITRAWDF4")) = False Then
                Qy1 = " AND CODTRADF4 = '" & TextoSql(Dr1("ITRAWDF4")) & "' "
            Else
                Qy1 = ""
            End If
            If Nada(Dr1("LINDF4WDF4"), True) = False Then
                Qy2 = " AND LINDF4 = " & Dr1("LINDF4WDF4")
            Else
                Qy2 = ""
            End If

            ' Finds the still-open D line, and only the first match is closed with today's date,
            ' time and the given user, then set to state X.
            Dt = Datos.Sel("SELECT * FROM DF4 WHERE DOCDF4 = '" & TextoSql(Dr1("DOCDF4WDF4")) & "' AND TIPDF4 = '" & TextoSql(Dr1("TIPDF4WDF4")) & "' AND CFADF4 = " & Dr1("CFADF4WDF4") & Qy2 & Qy1 & " AND ESTDF4 = 'D'")
            If Dt.Tables(0).Rows.Count <> 0 Then
                Dr = Dt.Tables(0).Rows(0)
                Dr("FECFINDF4") = Dato_Especial("!HOY")
                Dr("HORFINDF4") = Hora()
                Dr("HFIDF4") = Hora_Decimal(Hora())
                Dr("USUFINDF4") = UsuarioInicia
                Dr("ESTDF4") = "X"
                Datos.Graba("DF4", Dr, "", "")
            End If
            ' The code XXX closes the whole CFA header rather than opening a new line.
            If Dr1("FTRAWDF4") = "XXX" Then
                Datos.Sql("UPDATE CFA SET ESTCFA = 'X' WHERE DOCCFA = '" & TextoSql(Dr1("DOCDF4WDF4")) & "' AND TIPCFA = '" & TextoSql(Dr1("TIPDF4WDF4")) & "' AND NUMCFA = " & Dr1("CFADF4WDF4"))

            Else
                ' An existing line in state P with the target code is reused; otherwise a new line
                ' is built.
                Dt = Datos.Sel("SELECT * FROM DF4 WHERE DOCDF4 = '" & TextoSql(Dr1("DOCDF4WDF4")) & "' AND TIPDF4 = '" & TextoSql(Dr1("TIPDF4WDF4")) & "' AND CFADF4 = " & Dr1("CFADF4WDF4") & " AND CODTRADF4 = '" & TextoSql(Dr1("FTRAWDF4")) & "' AND ESTDF4 = 'P'")
                If Dt.Tables(0).Rows.Count = 0 Then
                    Dr = Datos.New_row("DF4")
                    Dr("DOCDF4") = Dr1("DOCDF4WDF4")
                    Dr("TIPDF4") = Dr1("TIPDF4WDF4")
                    Dr("CFADF4") = Dr1("CFADF4WDF4")
                    ' The new line number is 10 above the current maximum for the document, e.g.
                    ' 40 when the highest is 30.
                    Dr("LINDF4") = 10 + Datos.Max_Campo("DF4", "LINDF4", "DOCDF4 = '" & TextoSql(Dr("DOCDF4")) & "' AND TIPDF4 = '" & TextoSql(Dr("TIPDF4")) & "' AND CFADF4 = " & Dr("CFADF4"))
                    Dr("DF1DF4") = Dr1("DF1DF4WDF4")
                    Dr("CODTRADF4") = Dr1("FTRAWDF4")
                    ' When OBSDF4 is empty, the TRA description replaces the WDF4 observation in
                    ' the in-memory row before it is copied.
                    If Nada(Dr("OBSDF4")) Then
                        Dt2 = Datos.Sel("SELECT DESTRA FROM TRA WHERE CODTRA = '" & TextoSql(Dr("CODTRADF4")) & "'")
                        If Dt2.Tables(0).Rows.Count > 0 Then
                            Dr1("OBSWDF4") = Dt2.Tables(0).Rows(0)(0)
                        End If

                    End If
                    ' Keeps at most 55 characters and appends the #NOPREV# marker, 64 characters
                    ' at most, within the 65 limit.
                    Dr("OBSDF4") = Mid(Mid(Cadena(Dr1("OBSWDF4")), 1, 55) & " #NOPREV#", 1, 65)
                Else
                    Dr = Dt.Tables(0).Rows(0)
                End If
                Dr("FECINIDF4") = Dato_Especial("!HOY")
                Dr("HORINIDF4") = Hora()
                Dr("HINDF4") = Hora_Decimal(Hora())
                ' An initiating user already on a reused line is kept; only empty ones take
                ' UsuarioInicia.
                If Nada(Dr("USUINIDF4")) Then
                    Dr("USUINIDF4") = UsuarioInicia
                End If
                ' Both new and reused lines end in state D, so Carga_Wdf4 will list them on the
                ' next load.
                Dr("ESTDF4") = "D"
                QuitarNulos(Dr, True)
                Datos.Graba("DF4", Dr, "", "")

            End If
        Next

        Datos.Sql("DELETE FROM WDF4 WHERE USUWDF4 = '" & TextoSql(Glo_Usu) & "'")
    End Sub

    ''' <summary>
    ''' Returns a dataset with one L68 table whose columns are defined here; its rows come from
    ''' Necesidades_Cpc_Recursiva.
    ''' </summary>
    Function Necesidades_Cpc(FecIni As String, FecFin As String, CliIni As String, CliFin As String, DieIni As String, DieFin As String, ArtIni As String, ArtFin As String, PriCli As String, FamIni As String, FamFin As String, MatIni As String, MatFin As String, FeeIni As String, FeeFin As String, AgeIni As String, AgeFin As String, TipCliIni As String, TipCliFin As String, NumIni As String, NumFin As String) As DataSet
        Dim Dt As DataSet
        Dim Rt As New DataSet
        Dim t As New DataTable
        Dim c As DataColumn

        ' Rarena is called before the work and Rnormal after the schema is written, around the
        ' whole build.
        Rarena()
        t = New DataTable
        t.TableName = "L68"
        'CREAMOS TABLAS
        c = New DataColumn
        c.DataType = Type.GetType("System.String")
        c.ColumnName = "DOCL68"
        c.MaxLength = 3
        t.Columns.Add(c)

        c = New DataColumn
        c.DataType = Type.GetType("System.String")
        c.ColumnName = "TIPL68"
        c.MaxLength = 1
        t.Columns.Add(c)

        c = New DataColumn
        c.DataType = Type.GetType("System.Double")
        c.ColumnName = "CDCL68"
        t.Columns.Add(c)

        c = New DataColumn
        c.DataType = Type.GetType("System.Double")
        c.ColumnName = "LINL68"
        t.Columns.Add(c)

        c = New DataColumn
        c.DataType = Type.GetType("System.String")
        c.ColumnName = "ARTL68"
        c.MaxLength = 20
        t.Columns.Add(c)

        c = New DataColumn
        c.DataType = Type.GetType("System.Double")
        c.ColumnName = "CANPEDL68"
        t.Columns.Add(c)

        c = New DataColumn
        c.DataType = Type.GetType("System.String")
        c.ColumnName = "MATL68"
        c.MaxLength = 20
        t.Columns.Add(c)

        c = New DataColumn
        c.DataType = Type.GetType("System.Double")
        c.ColumnName = "CANMATL68"
        t.Columns.Add(c)

        Rt.Tables.Add(t)
        ' MatIni and MatFin are not passed here; they only reach the recursive step, which
        ' receives them alongside the fabrication lines.
        Dt = Lineas_DPC_Fabricacion(FecIni, FecFin, CliIni, CliFin, DieIni, DieFin, ArtIni, ArtFin, PriCli, FamIni, FamFin, FeeIni, FeeFin, "", AgeIni, AgeFin, TipCliIni, TipCliFin, NumIni, NumFin)
        Necesidades_Cpc_Recursiva(Dt, MatIni, MatFin, Rt)
        ' The L68 schema is written to an .XSD file under the WSOFYS-7 folder of AppDrive on every
        ' call.
        Rt.WriteXmlSchema(AppDrive & "\WSOFYS-7\L68.XSD")
        Rnormal()

        Return Rt

    End Function

    ''' <summary>
    ''' Returns '' for Nothing or DBNull, otherwise the text with single quotes doubled, e.g. O'Neil
    ''' becomes O''Neil, so the value can sit inside a quoted SQL literal.
    ''' </summary>
    Private Shared Function TextoSql(Valor As Object) As String
        If Valor Is Nothing OrElse IsDBNull(Valor) Then
            Return ""
        End If
        Return Replace(CStr(Valor), "'", "''")
    End Function


End Class
