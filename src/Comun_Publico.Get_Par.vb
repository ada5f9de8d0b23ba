' Loads the PAR parameter table into Par_Tab, where each parameter becomes a string column named
' after its code and holding its value in Caption, and offers related lookups for users, scheduled
' tasks, document series and CFGPRE settings. Get_Par first repairs rows with a blank USUPAR, then
' reads rows ordered default, group, user, so later rows overwrite earlier captions, then lays
' CONFIG.TXT entries on top and finally seeds the year and the ACU counters when ANO is still
' 1900. Existe_Par only gives meaningful answers after Get_Par has filled Par_Tab. Existe_Serie
' keeps its answers in the shared Accesos_Varios string so each series is queried once.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Math
Imports Gma.QrCodeNet.Encoding
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Management

Partial Module Comun_Publico

    ''' <summary>
    ''' With Por_Usuario False every row is read with no ORDER BY, so when a code has several rows
    ''' the value that wins depends on the order the database returns them in.
    ''' </summary>
    Sub Get_Par(ByVal Por_Usuario As Boolean)
        Par_Tab = New DataTable

        Depura("Comprobando usuarios de parámetros", False)
        'Corrección de datos y campo vacío
        Dim Ds As DataSet = Sel("SELECT CODPAR FROM PAR WHERE (USUPAR IS NULL) OR (USUPAR = '') OR (USUPAR = ' ') OR (RTRIM(USUPAR) = '')")
        ' With no table returned the message is shown and End stops the whole application, because
        ' nothing afterwards can run without PAR.
        If Ds.Tables.Count = 0 Then
            MsgBox("Error al acceder a la tabla PAR")
            End
        End If
        ' A blank-user row is redundant when the same code already has an XTODOS or group row, so
        ' it is deleted; if it is the only row for the code it survives and becomes XTODOS below.
        For Each row As DataRow In Ds.Tables(0).Rows
            'Si el parámetro existe para el operador XTODOS o para el grupo se borra la línea con el usuario en blanco
            Dim Di As DataSet = Sel("SELECT * FROM PAR WHERE CODPAR = '" & row("CODPAR") & "' AND (USUPAR = 'XTODOS' OR USUPAR = '" & Replace(Glo_Gru, "'", "''") & "')")
            If Di.Tables(0).Rows.Count > 0 Then
                Sql("DELETE FROM PAR WHERE CODPAR = '" & row("CODPAR") & "' AND ((USUPAR IS NULL) OR (USUPAR = '') OR (USUPAR = ' ') OR (RTRIM(USUPAR) = ''))")
            End If
        Next
        'En el resto se pone XTODOS
        If SqlServer Then
            ' SQL Server covers NULL and whitespace in one statement; the other engine needs the
            ' same four cases as separate statements.
            Sql("UPDATE PAR SET USUPAR = 'XTODOS' WHERE RTRIM(ISNULL(USUPAR,'')) = '' ")
        Else
            Sql("UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR IS NULL) ")
            Sql("UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR = '') ")
            Sql("UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR = ' ') ")
            Sql("UPDATE PAR SET USUPAR = 'XTODOS' WHERE RTRIM(USUPAR) = '' ")
        End If
        'Si iniciando 7 coge todos los parámetros
        If Iniciando7 Then
            Ds = Sel("SELECT * FROM PAR")
        Else
            ' Rows are ranked XTODOS 1, group 2 and user 3, and the caption loop keeps the last
            ' row seen, so with XTODOS "21" and group "10" and no user row the parameter ends as
            ' "10".
            If Not Por_Usuario Then
                'Si la tablas no se distinguen por usuario
                Ds = Sel("SELECT CODPAR,VALPAR,USUPAR FROM PAR")
            Else
                'Seleccion de parametros acorde al grupo y usuario
                If SqlServer Then
                    'Así los ordenamos y deberíamos tener primeros los grupo.
                    Ds = Sel("SELECT CODPAR,VALPAR,RTRIM(USUPAR) AS USUPAR FROM PAR WHERE (RTRIM(USUPAR) = 'XTODOS' OR RTRIM(USUPAR) = '" & Replace(Glo_Gru, "'", "''") & "' OR RTRIM(USUPAR) = '" & Replace(Glo_Usu, "'", "''") & "') ORDER BY CASE WHEN RTRIM(USUPAR) = 'XTODOS' THEN 1 WHEN RTRIM(USUPAR) = '" & Replace(Glo_Usu, "'", "''") & "' THEN 3 ELSE 2 END, RTRIM(USUPAR) DESC")
                Else
                    ' The other engine cannot rank in the query, so the computed ORDPAR column
                    ' rebuilds the same 1/2/3 rank, trimming padded USUPAR values.
                    Ds = Sel("SELECT CODPAR,VALPAR,USUPAR FROM PAR WHERE (USUPAR = 'XTODOS' OR USUPAR = '" & Replace(Glo_Gru, "'", "''") & "' OR USUPAR = '" & Replace(Glo_Usu, "'", "''") & "') ORDER BY USUPAR DESC")
                    Ds.Tables(0).Columns.Add("ORDPAR", GetType(Integer), "IIF(TRIM(USUPAR) = 'XTODOS', 1, IIF(TRIM(USUPAR) = '" & Replace(Glo_Usu, "'", "''") & "', 3, 2))")
                    Ds.Tables(0).DefaultView.Sort = "ORDPAR, USUPAR DESC"
                    ' ToTable copies the rows in sorted order; the loop below reads Rows, which
                    ' would ignore DefaultView.Sort.
                    Dim Tbl_Ord As DataTable = Ds.Tables(0).DefaultView.ToTable()
                    Ds = New DataSet
                    Ds.Tables.Add(Tbl_Ord)
                End If
            End If
        End If
        Dim Tbl As DataTable = Ds.Tables(0)
        Dim dc As DataColumn
        ' The Int16 counter limits this loop to 32767 rows.
        For N As Int16 = 0 To Tbl.Rows.Count - 1
            dc = New DataColumn()
            dc.DataType = Type.GetType("System.String")
            dc.ColumnName = Trim(Tbl.Rows(N)("CODPAR"))
            If Nada(Tbl.Rows(N)("VALPAR")) Then
                dc.Caption = ""
            Else
                dc.Caption = Tbl.Rows(N)("VALPAR")
            End If
            ' The first row for a code creates the column; later rows only replace its caption, so
            ' the last row in rank order decides the value.
            If Par_Tab.Columns.IndexOf(dc.ColumnName) = -1 Then
                Par_Tab.Columns.Add(dc)
            Else
                Par_Tab.Columns(dc.ColumnName).Caption = dc.Caption
            End If
        Next
        Tbl = Nothing

        ' CONFIG.TXT is read after the database, so its entries override PAR values and can add
        ' parameters that PAR does not have. Lines starting with "-" are skipped.
        If PAR_En_Config Then
            FileOpen(10, WsofysPath & "\CONFIG.TXT", OpenMode.Input)
            Dim T As String
            Dim Partes() As String
            While Not EOF(10)
                T = LineInput(10)
                'Excluimos los comentarios
                If Mid(T, 1, 1) <> "-" Then
                    ' The upper-case comparison makes the "(PAR)" marker match in any letter case.
                    If InStr(T, "(PAR)") > 0 Or InStr(UCase(T), "(PAR)") > 0 Then
                        'Tenemos un parámetro. Revisamos si nos interesa
                        Partes = Get_Partes(T)
                        ' After Get_Partes splits the line, item 2 is the user, 3 the code and 4
                        ' the value; only XTODOS or the exact Glo_Usu apply, and group entries are
                        ' ignored here.
                        If Partes(2) = "XTODOS" Or Partes(2) = Glo_Usu Then
                            'Distinguimos si es un parámetro ya existente o es uno propio del config
                            If Par_Tab.Columns.IndexOf(Partes(3)) <> -1 Then
                                Par_Tab.Columns(Partes(3)).Caption = Partes(4)
                            Else
                                dc = New DataColumn()
                                dc.DataType = Type.GetType("System.String")
                                dc.ColumnName = Partes(3)
                                dc.Caption = Partes(4)
                                Par_Tab.Columns.Add(dc)
                            End If
                        End If
                    End If
                End If
            End While
            FileClose(10)
        End If


        ' When ANO is still 1900 it is set to the current year both in PAR and in Par_Tab, so no
        ' reload is needed; this assumes the ANO column exists.
        If Valor(Par("ANO")) = "1900" Then
            Sql("UPDATE PAR SET VALPAR = '" & Date.Today.Year & "' WHERE CODPAR = 'ANO'")
            Par_Tab.Columns("ANO").Caption = Date.Today.Year
            ' The two-digit year is scaled to six digits: 25 gives 250000 and 7 gives 700000.
            Dim Num As Integer = Date.Today.Year - 2000
            If Num < 10 Then
                Num = Num * 100000
            Else
                Num = Num * 10000
            End If
            ' Only counters still at zero for the listed DRNACU values are set, so counters
            ' already in use are left alone.
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 1")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 2")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 3")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 4")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 7")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 8")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 10")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 11")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 12")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 13")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 14")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 17")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 18")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 20")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 21")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 22")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 80")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 81")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 82")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 83")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 84")
            Sql("UPDATE ACU SET NUMACU = " & Num & " WHERE NUMACU = 0 AND DRNACU = 85")
        End If
    End Sub


    ''' <summary>
    ''' Returns "" when the user is not in USU or when no PAR row matches, and otherwise the value
    ''' from the user's row, then the group's, then XTODOS.
    ''' </summary>
    Function Get_Valor_Par_Usuario(ByVal Parametro As String, ByVal Usuario As String) As String
        Dim Resultado As String = ""
        Dim Ds_Par As DataSet
        Dim Ds_Usu As DataSet = Sel("SELECT GRUUSU FROM USU WHERE CODUSU = '" & Replace(Usuario, "'", "''") & "'")
        If Ds_Usu.Tables(0).Rows.Count = 0 Then Return ""
        ' The first row returned is the one used. The user's row is sorted first, then the group's,
        ' and XTODOS last, so the default is used only when neither has the parameter.
        If SqlServer Then
            Ds_Par = Sel("SELECT CODPAR,VALPAR,USUPAR FROM PAR WHERE CODPAR = '" & Replace(Parametro, "'", "''") & "' AND (USUPAR = 'XTODOS' OR USUPAR = '" & Replace(Usuario, "'", "''") & "' OR USUPAR = '" & Replace(Cadena(Ds_Usu.Tables(0).Rows(0)("GRUUSU")), "'", "''") & "' OR USUPAR = '" & Replace(Usuario, "'", "''") & "') ORDER BY CASE WHEN USUPAR = 'XTODOS' THEN 3 WHEN USUPAR = '" & Replace(Usuario, "'", "''") & "' THEN 1 ELSE 2 END, USUPAR")
        Else
            Ds_Par = Sel("SELECT CODPAR,VALPAR,USUPAR FROM PAR WHERE CODPAR = '" & Replace(Parametro, "'", "''") & "' AND (USUPAR = 'XTODOS' OR USUPAR = '" & Replace(Usuario, "'", "''") & "' OR USUPAR = '" & Replace(Cadena(Ds_Usu.Tables(0).Rows(0)("GRUUSU")), "'", "''") & "' OR USUPAR = '" & Replace(Usuario, "'", "''") & "') ORDER BY USUPAR")
            ' On the other engine the rank is computed in the DataTable, with the user 1, the
            ' group 2 and XTODOS 3, and applied through the view's sort.
            Ds_Par.Tables(0).Columns.Add("ORDPAR", GetType(Integer), "IIF(TRIM(USUPAR) = 'XTODOS', 3, IIF(TRIM(USUPAR) = '" & Replace(Usuario, "'", "''") & "', 1, 2))")
            Ds_Par.Tables(0).DefaultView.Sort = "ORDPAR, USUPAR"
        End If
        If Ds_Par.Tables(0).Rows.Count > 0 Then
            ' Reading through DefaultView picks up the sort set above; on SQL Server the view is
            ' unsorted and follows the query's order.
            Resultado = Cadena(Ds_Par.Tables(0).DefaultView(0)("VALPAR"))
        End If
        Return Resultado
    End Function


    ''' <summary>
    ''' Loads the active tasks (ACTCFGTAR = 'S') that belong to XTODOS or the current user into
    ''' DsTAR. HULCFGTAR is zeroed only in the loaded rows, and the two flags are only ever set to
    ''' True here, never cleared.
    ''' </summary>
    Sub Carga_Tareas()
        DsTAR = Sel("SELECT ACCCFGTAR,ACTCFGTAR,CADCFGTAR,CONCFGTAR,DESCFGTAR,DIACFGTAR,FEFCFGTAR,FEICFGTAR,FULCFGTAR,HFICFGTAR,HINCFGTAR,HULCFGTAR,NOMCFGTAR,PRGCFGTAR,SEMCFGTAR,USUCFGTAR FROM CFGTAR WHERE (USUCFGTAR = 'XTODOS' OR USUCFGTAR= '" & Replace(Glo_Usu, "'", "''") & "') AND ACTCFGTAR = 'S'",)
        If DsTAR.Tables.Count > 0 Then
            If DsTAR.Tables(0).Rows.Count > 0 Then
                For Each Row As DataRow In DsTAR.Tables(0).Rows()
                    Row("HULCFGTAR") = 0
                Next
                Existen_Tareas = True
                ' A task whose CADCFGTAR is below 1 is what sets the per-second flag; an empty
                ' Select result has UBound -1.
                If UBound(DsTAR.Tables(0).Select("CADCFGTAR<1")) <> -1 Then
                    Existen_Tareas_PorSegundos = True
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Characters 7 to 9 of Serie give the table suffix and character 11 gives the series letter,
    ''' so a type of "CFP" with the letter "B" looks up "FAB" in SERCFP through connection Cnn. An
    ''' unlisted type leaves Codser empty.
    ''' </summary>
    Public Function Existe_Serie(ByVal Serie As String, ByVal Cnn As String) As Boolean
        Dim Codser As String = ""
        Dim Tipo As String = Mid(Serie, 7, 3)
        Select Case Tipo
            Case "CAC", "CAP"
                Codser = "AL" & Mid(Serie, 11, 1)
            Case "CFC", "CFP"
                Codser = "FA" & Mid(Serie, 11, 1)
            Case "CPC", "CPP"
                Codser = "PE" & Mid(Serie, 11, 1)
            Case "CRC", "CRP"
                Codser = "PR" & Mid(Serie, 11, 1)
        End Select
        ' Accesos_Varios keeps "|Serie=S" or "|Serie=N" entries, so each series hits the database
        ' only once per value of that string.
        If InStr(Accesos_Varios, Serie) = 0 Then
            Dim Ds_AC As DataSet = Sel("SELECT TOP 1 CODSER" & Tipo & " FROM SER" & Tipo & " WHERE CODSER" & Tipo & " = '" & Codser & "'",, Cnn)
            If Ds_AC.Tables(0).Rows.Count = 0 Then
                Accesos_Varios = Accesos_Varios & "|" & Serie & "=N"
            Else
                Accesos_Varios = Accesos_Varios & "|" & Serie & "=S"
            End If
        End If
        ' Only a cached "=N" gives False; every other case counts as existing.
        If InStr(Accesos_Varios, Serie & "=N") > 0 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' A code counts as existing if Get_Par made a column for it, whether that came from PAR or
    ''' from CONFIG.TXT.
    ''' </summary>
    Function Existe_Par(ByVal Parametro As String) As Boolean
        If Par_Tab.Columns.IndexOf(Parametro) = -1 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Prefix match on CLACFGPRE in the already loaded DsCFGPRE: "AB" matches "ABC". The first
    ''' matching row in table order gives the value, and "" is returned when nothing matches.
    ''' </summary>
    Function Acc_CfgPre(ByVal Acc_Tipo As String) As String
        Dim Ds_CFg() As DataRow = DsCFGPRE.Tables(0).Select("CLACFGPRE LIKE '" & Acc_Tipo & "%'")
        If UBound(Ds_CFg) <> -1 Then
            Return Ds_CFg(0)("VALCFGPRE")
        Else
            Return ""
        End If
    End Function

End Module
