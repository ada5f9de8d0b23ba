Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the text of one spreadsheet cell given a reference such as "B3". The reference is
    ''' split into a column number and a row number, and the first table that Excel_Ds reads from
    ''' the file is then scanned for that position.
    ''' </summary>
    Function Celda_Xls(ByVal Celda As String, ByVal Fichero As String) As String

        Dim Col As Short
        Dim i, j, l As Short
        Dim Aux_str As String = ""

        Dim Wds As DataSet
        Dim Wrw As DataRow
        Dim Pos_Fich As Short
        Dim Pos_Hoja As Short = 0

        Rarena()

        ' Letters build the column in base 26 and digits build the row. For example, "AA10" gives
        ' Col 1*26+1 = 27 and Pos_Hoja 10. Letters are expected in uppercase, because Asc minus 64
        ' maps "A" to 1.
        Col = 0
        For i = 1 To Len(Celda)
            If IsNumeric(Mid(Celda, i, 1)) Then
                Pos_Hoja = Pos_Hoja * 10 + Mid(Celda, i, 1)
            Else
                If Col <> 0 Then Col = Col * 26
                Col = Col + Asc(Mid(Celda, i, 1)) - 64
            End If
        Next i

        Replace(Replace(Nombre_Fichero(UCase(Fichero)), ".XLSX", ""), ".XLS", "")

        Wds = Excel_Ds(Fichero, "")

        ' An unreadable workbook produces no tables, so the user is shown the file name and the
        ' result is an empty string.
        If Wds.Tables.Count = 0 Then
            MsgBox("Error en fichero excel : " & Fichero)
            Return ""

        Else
            Pos_Fich = 0
            For Each Wrw In Wds.Tables(0).Rows
                QuitarNulos(Wrw)
                Pos_Fich = Pos_Fich + 1
                l = 0
                For j = 0 To Wrw.Table.Columns.Count - 1
                    l = l + 1

                    ' Pos_Fich counts data rows from 1, so the cell reference "B3" matches the
                    ' second data row. That row sits one below the first row of the sheet. The
                    ' value returned is the first matching cell.
                    If Pos_Fich = Pos_Hoja - 1 And l = Col Then
                        Aux_str = Wrw(j)
                        Return Aux_str
                    End If

                Next

            Next Wrw
        End If

        ' Reached when the reference lies past the last data row or past the last column, in which
        ' case the result stays empty.
        Return Aux_str

    End Function

    ''' <summary>
    ''' Reads the PEDIDOS sheet and copies each row's BULTO into NCADPL on the DPL lines of document
    ''' Doc/Tip/Num that have the same CODIGO and EANCENTRO.
    ''' </summary>
    Sub Recoge_DPL_Xls(ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByVal Fichero As String)
        Rarena()

        MsgBox("AVISO: La hoja de excel debe llamarse PEDIDOS")

        Dim Wds, Dsa As DataSet
        Dim Wrw, Wrw1 As DataRow

        Wds = Excel_Ds(Fichero, "PEDIDOS")

        For Each Wrw In Wds.Tables(0).Rows
            QuitarNulos(Wrw)

            ' Single quotes in CODIGO are doubled and quotes in EANCENTRO are dropped before they
            ' go into the SQL text. Doc and Tip are inserted as given, and Num is inserted without
            ' quotes, so it must be numeric.
            Dsa = Sel("SELECT * FROM DPL WHERE DOCDPL = '" & Doc & "' AND TIPDPL = '" & Tip & "' AND NUMDPL = " & Num & " AND CODDPL = '" & Replace(Wrw("CODIGO"), "'", "''") & "' AND EA4DPL = '" & Replace(Wrw("EANCENTRO"), "'", "") & "'")
            If Dsa.Tables(0).Rows.Count <> 0 Then
                ' Every DPL line that matches is updated, and Graba is given NCADPL as the column
                ' to write.
                For Each Wrw1 In Dsa.Tables(0).Rows()
                    Wrw1("NCADPL") = Wrw("BULTO")
                    Graba("DPL", Wrw1, "S", "", False, "", "NCADPL")
                Next
            End If

        Next

        ' The CPL header of the document is flagged MODCPL = 'S' once the sheet is processed,
        ' whether or not any line matched.
        Sql("UPDATE CPL SET MODCPL = 'S' WHERE DOCCPL = '" & Doc & "' AND TIPCPL = '" & Tip & "' AND NUMCPL = " & Num)

        Wds = Nothing : Dsa = Nothing

        Rnormal()

        MsgBox("Proceso finalizado")

    End Sub

    ''' <summary>
    ''' Loads a monthly payroll workbook into the operator file (OPE) and into the payroll history
    ''' (NOM) for the year from Par("ANO") and the given month. Mismatches against stored values are
    ''' written through Informe as the rows are processed.
    ''' </summary>
    Sub Recoge_Nominas_Logic_Control(ByVal Fichero As String, ByVal Mes As String)

        Dim Wds, Dsa As DataSet
        Dim Wrw, Wrw1 As DataRow

        Rarena()

        Wds = Excel_Ds(Fichero, "")

        If Wds.Tables.Count = 0 Then
            MsgBox("Error en fichero excel : " & Fichero)
            Rnormal()
            Exit Sub

        Else
            Informe("ABSORCIÓN DE FICHERO DE NÓMINAS DE LOGIC CONTROL", True)

            ' Existing NOM rows for that year and month are deleted first, so running the import
            ' again replaces the month rather than duplicating it.
            Sql("DELETE FROM NOM WHERE ANONOM = " & Par("ANO") & " AND MESNOM = " & Mes)

            For Each Wrw In Wds.Tables(0).Rows
                QuitarNulos(Wrw)

                ' Operators are matched by AFIOPE against the "NSS Trabajador" column. When
                ' several rows match, only the first is used.
                Dsa = Sel("SELECT * FROM OPE WHERE AFIOPE = '" & Replace(Wrw("NSS Trabajador"), "'", "''") & "'")

                If Dsa.Tables(0).Rows.Count = 0 Then
                    Informe("El NSS Trabajador : " & Wrw("NSS Trabajador") & " no existe en el fichero de Operarios")

                Else
                    Wrw1 = Dsa.Tables(0).Rows(0)

                    QuitarNulos(Wrw1)

                    ' Each stored amount is compared with the sheet value before it is
                    ' overwritten. Column names use "#" where the sheet headers show ".", as the
                    ' report text shows.
                    If Dsa.Tables(0).Rows(0)("IN1OPE") <> Wrw("Total Devengos") Then
                        Informe("Diferencia en Total Devengos Trabajador : " & Dsa.Tables(0).Rows(0)("NOMOPE") & " Actual : " & Dsa.Tables(0).Rows(0)("IN1OPE") & "  Nuevo : " & Wrw("Total Devengos"))
                    End If

                    Dsa.Tables(0).Rows(0)("IN1OPE") = Wrw("Total Devengos")

                    If Dsa.Tables(0).Rows(0)("IN2OPE") <> Wrw("Total Coste S#S#") Then
                        Informe("Diferencia en Total Coste S.S. Trabajador : " & Dsa.Tables(0).Rows(0)("NOMOPE") & " Actual : " & Dsa.Tables(0).Rows(0)("IN2OPE") & "  Nuevo : " & Wrw("Total Coste S#S#"))
                    End If

                    Dsa.Tables(0).Rows(0)("IN2OPE") = Wrw("Total Coste S#S#")

                    If Dsa.Tables(0).Rows(0)("IN3OPE") <> Wrw("Ret# I#R#P#F#") Then
                        Informe("Diferencia en Ret. I.R.P.F. Trabajador : " & Dsa.Tables(0).Rows(0)("NOMOPE") & " Actual : " & Dsa.Tables(0).Rows(0)("IN3OPE") & "  Nuevo : " & Wrw("Ret# I#R#P#F#"))
                    End If

                    Dsa.Tables(0).Rows(0)("IN3OPE") = Wrw("Ret# I#R#P#F#")

                    ' IN4OPE holds Dctos. S.S. plus Total Coste S.S., each passed through
                    ' Valor_00, so 100 and 250 give 350.
                    If Dsa.Tables(0).Rows(0)("IN4OPE") <> Valor_00(Valor_00(Wrw("Dctos# S#S#")) + Valor_00(Wrw("Total Coste S#S#"))) Then
                        Informe("Diferencia en Dctos. S.S. Trabajador : " & Dsa.Tables(0).Rows(0)("NOMOPE") & " Actual : " & Dsa.Tables(0).Rows(0)("IN4OPE") & "  Nuevo : " & Valor_00(Valor_00(Wrw("Dctos# S#S#")) + Valor_00(Wrw("Total Coste S#S#"))))
                    End If

                    Dsa.Tables(0).Rows(0)("IN4OPE") = Valor_00(Valor_00(Wrw("Dctos# S#S#")) + Valor_00(Wrw("Total Coste S#S#")))

                    If Dsa.Tables(0).Rows(0)("PTSOPE") <> Wrw("Líquido") Then
                        Informe("Diferencia en Líquido Trabajador : " & Dsa.Tables(0).Rows(0)("NOMOPE") & " Actual : " & Dsa.Tables(0).Rows(0)("PTSOPE") & "  Nuevo : " & Wrw("Líquido"))
                    End If

                    Dsa.Tables(0).Rows(0)("PTSOPE") = Wrw("Líquido")

                    Dsa.Tables(0).Rows(0)("IN5OPE") = Valor_00(Wrw("Anticipos"))
                    Dsa.Tables(0).Rows(0)("IN7OPE") = Valor_00(Wrw("ABS#VOLUN"))

                    ' The column list names the seven amounts that were just set on the operator.
                    Graba("OPE", Dsa.Tables(0).Rows(0), "", "", True, "", "IN1OPE,IN2OPE,IN3OPE,IN4OPE,PTSOPE,IN5OPE,IN7OPE")

                    ' The NOM row copies the operator's amounts after the update. IN6OPE is copied
                    ' as stored, because it is never read from the sheet.
                    Wrw1 = New_row("NOM")
                    Wrw1("ANONOM") = Par("ANO")
                    Wrw1("MESNOM") = Mes
                    Wrw1("OPENOM") = Dsa.Tables(0).Rows(0)("CODOPE")
                    Wrw1("IN1NOM") = Dsa.Tables(0).Rows(0)("IN1OPE")
                    Wrw1("IN2NOM") = Dsa.Tables(0).Rows(0)("IN2OPE")
                    Wrw1("IN3NOM") = Dsa.Tables(0).Rows(0)("IN3OPE")
                    Wrw1("IN4NOM") = Dsa.Tables(0).Rows(0)("IN4OPE")
                    Wrw1("PTSNOM") = Dsa.Tables(0).Rows(0)("PTSOPE")
                    Wrw1("IN6NOM") = Dsa.Tables(0).Rows(0)("IN6OPE")
                    Wrw1("IN5NOM") = Dsa.Tables(0).Rows(0)("IN5OPE")
                    Wrw1("IN7NOM") = Dsa.Tables(0).Rows(0)("IN7OPE")

                    QuitarNulos(Wrw1)

                    Graba("NOM", Wrw1)

                End If
            Next

        End If

        Wds = Nothing

        ' INFORME.TXT under WsofysPath is opened maximized in Notepad once the loop ends.
        Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", AppWinStyle.MaximizedFocus)

        Rnormal()

    End Sub

End Class
