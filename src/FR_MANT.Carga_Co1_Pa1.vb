Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports Prinerex.Funciones
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills this user's rows in CO1 when Eor is "E" or "D", or in PA1 otherwise. It first deletes
    ''' the user's incomplete rows. Then it either copies pending CAR or CPR documents in two
    ''' passes, or, when Busqueda_Especial is "COBP", copies COB rows whose ESTCCOB is 'P'. Eor "D"
    ''' takes the "E" path, and Devolucion then changes the CON value and the AUT column of each
    ''' row.
    ''' </summary>
    Private Sub Carga_Co1_Pa1(ByVal Eor As String, ByVal Condiciones As String, ByVal Busqueda_Especial As String,
      ByVal Supervisadas As String, ByVal RutDie As String, ByVal FEnv As String)
        ' Esquelts de COBROS PAGOS
        ' Condiciones es: (TAL >= "" AND TAL <= "A1" or TAL = "T1") AND (ENTR >= " " AND ENTR <= "ZZZZZZZZZZ") AND (VTO <= Ctod("03/03/2011")) AND (VIS = "V1" OR VIS = "T1")  AND  (COD >= "" AND COD <= "99999")  AND (TXT >= "N" OR !FINDTXT("11",TXT) = "") AND  TIP <> "RES" order By ENTR
        'Si es 'COBP' significa que es CAMBIO DE POSICION (VOY A CARGAR LOS COBROS CAMBIADOS DE POSICION)
        '[Eor]:
        ' - En cobros = E 
        ' - En pagos = R
        Rarena()
        ' Column names are built by joining a field code to one of these table names, so "DOC" &
        ' Dc2 gives DOCCAR for receivables and DOCCPR for payables.
        Dim Dc1 As String = ""          'Tabla de COBROS o PAGOS
        Dim Dc2 As String = ""
        Dim Dc4 As String = ""
        Dim Dc5 As String = ""
        Dim Dc6 As String = ""          'Tabla de CAF/CPF/CFC/CFP
        ' Written into the CON column of every inserted row: 7 for "E", 92 for "D" and 6 for any
        ' other Eor.
        Dim Min_Con As Short            'Numero mínimo de conexión (CON)
        Dim Emp_Avi As String = ""
        Dim Sqw As String
        Dim Qw2 As String = ""
        Dim Qw3 As String = ""
        Dim Tabla_cam As String = ""
        Dim Tabla_join As String = ""
        Dim Dr As DataSet
        Dim Dr2 As DataSet
        Dim R As DataRow
        Dim Q As DataRow
        Dim i As Short
        Dim Ok2 As Boolean
        Dim Voy_insert As Boolean
        Dim Sql As String = ""
        Dim Devolucion As Boolean
        ' True only on the payables path when SOLOCONT reads "S". It later blocks inserts whose
        ' CFP row has ESTCFP "P".
        Dim Con_rebuelta As Boolean = False
        ' "D" is turned into "E" before the tables are chosen, so devolutions use the receivables
        ' tables and differ only through Devolucion.
        If Eor = "D" Then
            Eor = "E"
            Devolucion = True
        End If
        If Eor = "E" Then
            Dc1 = "CO1"
            Dc2 = "CAR"
            Dc4 = "CDC"
            Dc5 = "CLI"
            Dc6 = "CFC"
            Min_Con = 7
            Emp_Avi = "cobro"
            If Devolucion Then
                Min_Con = 92
            End If
        Else
            Dc1 = "PA1"
            Dc2 = "CPR"
            Dc4 = "CDP"
            Dc5 = "PRO"
            Dc6 = "CFP"
            Min_Con = 6
            Emp_Avi = "pago"
            If TextoText("SOLOCONT") = "S" Then
                Con_Rebuelta = True
            End If
        End If

        ' Keeps only CPR documents whose CFP NRECFP starts with seven numeric characters matching
        ' a CFC number, where the linked CAR has ESTCAR 'X' and the CPR row does not.
        If Eor = "R" AndAlso Busqueda_Especial = "1" Then   'Busqueda de prioridad máxima porque provienen de albaranes (pendiente recepcionar) siempre preferente
            Condiciones &= " AND CDPCPR IN ( SELECT CDPCPR FROM CPR, CFP, CFC, CAR WHERE ISNUMERIC(SUBSTRING(NRECFP,1,7)) = 1 AND CAST(SUBSTRING(NRECFP,1,7) AS INTEGER) = NUMCFC  AND DOCCPR = DOCCFP " &
                 "AND TIPCPR = TIPCFP AND CDPCPR = NUMCFP AND DOCCAR = DOCCFC AND TIPCAR = TIPCFC AND CDCCAR = NUMCFC AND  ESTCAR = 'X' AND ESTCPR <> 'X' )"
        End If

        ' Single quotes in the VIS text are doubled so it stays inside the LIKE literal. Any
        ' client whose VISCLI contains that text matches.
        If Eor = "E" AndAlso Not Nada(TextoText("VIS")) Then
            Condiciones &= " AND CLICAR IN (SELECT CODCLI FROM CLI WHERE VISCLI LIKE '%" & Replace(TextoText("VIS"), "'", "''") & "%')"
        End If
        'Primero borro los grabados de este usuario en DC1 mal conectados ó impago
        Sql = "DELETE FROM " & Dc1 & " WHERE USU" & Dc1 & " = '" & Replace(Glo_Usu, "'", "''") & "' AND ( (ESTC" & Dc1 & " = 'P' OR BDE" & Dc1 & " = '' OR (BDE" & Dc1 & " IS NULL) OR IMP" & Dc1 & " = 0 OR (IMP" & Dc1 & " IS NULL)))"
        ' The delete runs before loading. Pass 2 reads the user's Dc1 rows, so rows left from
        ' earlier loads that survive this delete still count there.
        Datos.Sql(Sql, , False)
        If Busqueda_Especial <> "COBP" Then
            ' Replace compares text exactly and case-sensitively here, so a full-range BDE filter
            ' is removed only when it appears in this exact form.
            Condiciones = Replace(Condiciones, "and (BDECAR >= "" "" and BDECAR <= ""ZZZZZZZZ"")", "")
            Condiciones = Replace(Condiciones, "and (BDECPR >= "" "" and BDECPR <= ""ZZZZZZZZ"")", "")
            Qw2 = ""    'Condiciones de CFP/CFC (sólo CCC)
            Tabla_cam = ""
            Qw3 = "((" & Condiciones & "))" & Qw2      'Todas las condiciones más las condiciones de DOC2 obligadas
            ' On SQL Server the CAM column comes from a LEFT JOIN to CFC or CFP. Elsewhere a
            ' constant 0 column with the same name is selected, so R("CAM" & Dc6) can be read
            ' either way.
            If SqlServer Then
                Tabla_cam = ",CAM" & Dc6
                Tabla_join = " LEFT OUTER JOIN " & Dc6 & " ON DOC" & Dc2 & " = DOC" & Dc6 & " AND TIP" & Dc2 & " = TIP" & Dc6 & " AND " & Dc4 & Dc2 & " = NUM" & Dc6 & " "
                ' On payables, Supervisadas "S" or "N" turns the join into an INNER JOIN and
                ' filters SUSONCFP: "S" needs 'S', and "N" needs null or empty. Any other value
                ' keeps the LEFT JOIN with no filter.
                If Dc6 = "CFP" And (Supervisadas = "S" Or Supervisadas = "N") Then
                    Tabla_join = Replace(Tabla_join, "LEFT OUTER JOIN CFP", "INNER JOIN CFP")
                    If Supervisadas = "S" Then
                        Qw3 = "ISNULL(SUSONCFP,'') = '" & Supervisadas & "' AND " & Qw3
                    Else
                        Qw3 = "ISNULL(SUSONCFP,'') = '' AND " & Qw3
                    End If
                End If
            Else
                Tabla_cam = ",0 AS CAM" & Dc6
                Tabla_join = ""
            End If
            ' Unless the conditions name "ANT" in double quotes, ANT documents are left out of
            ' pass 1 and can only arrive through pass 2.
            If InStr(Qw3, """ANT""") = 0 Then Qw3 = "DOC" & Dc2 & " <> 'ANT' AND " & Qw3
            Sqw = "SELECT DOC" & Dc2 & ",TIP" & Dc2 & "," & Dc4 & Dc2 & "," & Dc5 & Dc2 & ",NRC" & Dc2 & ",BDE" & Dc2 & ",EST" & Dc2 & ",FPA" & Dc2 & ",AVI" & Dc2 & ",SRE" & Dc2 &
                  ",FEV" & Dc2 & ",IMP" & Dc2 & ",PAG" & Dc2 & ",SGA" & Dc2 & ",GAS" & Dc2 & Tabla_cam & " FROM " & Dc2 & Tabla_join & " WHERE " & Qw3
            Dr = Datos.Sel(Sqw,,,,,,, False)
            ' The default button is No. Answering No jumps to SALE with nothing loaded, although
            ' the earlier delete has already run.
            If Dr.Tables(0).Rows.Count > 100 Then   'Con más de 100 registros pide confirmación para continuar
                If vbYes <> MsgBox("Ha seleccionado cargar un gran número de documentos pendientes de " & Emp_Avi &
                                   vbCrLf & " ¿Desea continuar? " & vbCrLf & "   (Pinche en N para introducir filtros y reducir la búsqueda)", vbYesNo + vbExclamation + vbDefaultButton2,
                                   "MUCHOS REGISTROS") Then
                    GoTo SALE
                End If
            End If

            ' Pass 1 walks the main query. Pass 2 replaces Dr with open ANT documents (EST below
            ' 'X', PAG above 0) whose CLI or PRO code already has rows for this user in Dc1.
            For i = 1 To 2
                If i = 2 Then   'Segunda iteración con documentos  ANT directos
                    Qw2 = "" 'Si hay condiciones sobre CCC o CDP no buscamos anticipos
                    ' Prefixing " 1=0 AND " makes pass 2 return no rows. This happens when the
                    ' conditions mention ANT together with CDCCAR or CDPCPR, or when
                    ' Empresa("VELLEZA") is true.
                    If (InStr(Qw3, "ANT") > 0 And (InStr(Qw3, "CDCCAR") > 0 Or InStr(Qw3, "CDPCPR") > 0)) Or Empresa("VELLEZA") Then Qw2 = " 1=0 AND "
                    Sqw = "SELECT DOC" & Dc2 & ",TIP" & Dc2 & "," & Dc4 & Dc2 & "," & Dc5 & Dc2 & ",NRC" & Dc2 & ",BDE" & Dc2 & ",EST" & Dc2 & ",FPA" & Dc2 & ",AVI" & Dc2 & ",SRE" & Dc2 &
                          ",FEV" & Dc2 & ",IMP" & Dc2 & ",PAG" & Dc2 & ",SGA" & Dc2 & ",GAS" & Dc2 & Tabla_cam & " FROM " & Dc2 & Tabla_join & " WHERE " & Qw2 & " ( DOC" & Dc2 & " = 'ANT' AND EST" & Dc2 & " < 'X' AND PAG" & Dc2 & " > 0) " &
                          " AND " & Dc5 & Dc2 & " IN ( SELECT DISTINCT " & Dc5 & Dc1 & " FROM " & Dc1 & " WHERE USU" & Dc1 & " = '" & Replace(Glo_Usu, "'", "''") & "') "
                    Dr = Datos.Sel(Sqw,,,,,,, False)
                End If
                For Each R In Dr.Tables(0).Rows
                    Q = Datos.New_row(Dc1)     'FICHEROS DE PREACONTABILIZACIONES COBROS
                    Q("USU" & Dc1) = Glo_Usu
                    ' The next code is read anew for each row, so each insert takes one more than
                    ' what Max_Campo returns after the previous Graba.
                    Q("COD" & Dc1) = 1 + Datos.Max_Campo(Dc1, "COD" & Dc1)
                    Q("DOC" & Dc1) = R("DOC" & Dc2)
                    Q("TIP" & Dc1) = R("TIP" & Dc2)
                    Q(Dc4 & Dc1) = R(Dc4 & Dc2)
                    ' With FEnv set, receivables rows whose DOC starts with "AL" or "FA" are
                    ' skipped unless CAC or CFC has the same document with ENV equal to FEnv. Rows
                    ' with other prefixes pass.
                    If Eor = "E" And FEnv <> "" Then
                        If Mid(Q("DOC" & Dc1), 1, 2) = "AL" Then
                            If 0 = Datos.Sel("SELECT COUNT(*) FROM CAC WHERE DOCCAC = '" & Texto_Sql(Q("DOC" & Dc1)) & "' AND TIPCAC = '" & Texto_Sql(Q("TIP" & Dc1)) & "' AND NUMCAC = " & Q(Dc4 & Dc1) & " AND ENVCAC = '" & Replace(FEnv, "'", "''") & "'",,,,,,, False).Tables(0).Rows(0)(0) Then GoTo Siguiente
                        End If
                        If Mid(Q("DOC" & Dc1), 1, 2) = "FA" Then
                            If 0 = Datos.Sel("SELECT COUNT(*) FROM CFC WHERE DOCCFC = '" & Texto_Sql(Q("DOC" & Dc1)) & "' AND TIPCFC = '" & Texto_Sql(Q("TIP" & Dc1)) & "' AND NUMCFC = " & Q(Dc4 & Dc1) & " AND ENVCFC = '" & Replace(FEnv, "'", "''") & "'",,,,,,, False).Tables(0).Rows(0)(0) Then GoTo Siguiente
                        End If
                    End If
                    ' With RutDie set, an "AL" or "FA" document is kept only if its CAC or CFC row
                    ' joins a DIE row, on client and DIE code, whose RUTDIE equals RutDie.
                    If Eor = "E" And RutDie <> "" Then
                        If Mid(Q("DOC" & Dc1), 1, 2) = "AL" Then
                            If 0 = Datos.Sel("SELECT COUNT(*) FROM CAC INNER JOIN DIE ON CLICAC = CLIDIE AND DIECAC = CODDIE WHERE RUTDIE = '" & Replace(RutDie, "'", "''") & "' AND DOCCAC = '" & Texto_Sql(Q("DOC" & Dc1)) & "' AND TIPCAC = '" & Texto_Sql(Q("TIP" & Dc1)) & "' AND NUMCAC = " & Q(Dc4 & Dc1),,,,,,, False).Tables(0).Rows(0)(0) Then GoTo Siguiente
                        End If
                        If Mid(Q("DOC" & Dc1), 1, 2) = "FA" Then
                            If 0 = Datos.Sel("SELECT COUNT(*) FROM CFC INNER JOIN DIE ON CLICFC = CLIDIE AND DIECFC = CODDIE WHERE RUTDIE = '" & Replace(RutDie, "'", "''") & "' AND DOCCFC = '" & Texto_Sql(Q("DOC" & Dc1)) & "' AND TIPCFC = '" & Texto_Sql(Q("TIP" & Dc1)) & "' AND NUMCFC = " & Q(Dc4 & Dc1),,,,,,, False).Tables(0).Rows(0)(0) Then GoTo Siguiente
                        End If
                    End If
                    Q("NRC" & Dc1) = R("NRC" & Dc2)
                    Q("BDE" & Dc1) = R("BDE" & Dc2)
                    Q("EST" & Dc1) = R("EST" & Dc2)
                    Q("FPA" & Dc1) = R("FPA" & Dc2)
                    Q("AVI" & Dc1) = R("AVI" & Dc2)
                    Q("SRE" & Dc1) = R("SRE" & Dc2)
                    If Eor = "R" Then
                        ' JUS receives SRE cut to the length that Lon_Campo reports for the JUS
                        ' column.
                        Q("JUS" & Dc1) = Mid(R("SRE" & Dc2), 1, Lon_Campo("JUS" & Dc1))
                    End If
                    Q(Dc5 & Dc1) = R(Dc5 & Dc2)
                    ' For GALRENIA payables other than PAG, JUS is replaced by the first seven
                    ' characters of NRECFP from Get_Cab when Ok2 comes back False.
                    If Eor = "R" And Empresa("GALRENIA") Then
                        If R("DOC" & Dc2) <> "PAG" Then
                            Dr2 = Datos.Get_Cab(Ok2, R("DOC" & Dc2), R("TIP" & Dc2), R(Dc4 & Dc2), "R", "*", False)
                            If Not Ok2 Then Q("JUS" & Dc1) = Mid(Dr2.Tables(0).Rows(0)("NRECFP"), 1, 7)
                        End If
                    End If
                    If Eor = "E" Then
                        ' On SQL Server, a CAR row with ESTCAR "R" has its IRE reduced by the
                        ' IMPCOB total of COB rows with OPECOB '31'. For example, Fal_Car 100 and
                        ' COB total 30 give 70. ISNULL yields 0 when there are none.
                        Q("IRE" & Dc1) = Fal_Car(R)
                        If SqlServer And R("ESTCAR") = "R" Then
                            Q("IRE" & Dc1) = Q("IRE" & Dc1) - Datos.Sel("SELECT ISNULL(SUM(IMPCOB),0) FROM COB WHERE DOCCOB = '" & Texto_Sql(R("DOCCAR")) & "' AND TIPCOB = '" & Texto_Sql(R("TIPCAR")) & "' AND CDCCOB = " & R("CDCCAR") & " AND OPECOB = '31'",,,,,,, False).Tables(0).Rows(0)(0)
                        End If
                    Else
                        Q("IRE" & Dc1) = Fal_Cpr(R)
                    End If
                    Q("VTO" & Dc1) = R("FEV" & Dc2)
                    If Devolucion Then Q("AUT" & Dc1) = "D"
                    Q("CON" & Dc1) = Min_Con
                    Q("CAM" & Dc1) = R("CAM" & Dc6)
                    QuitarNulos(Q, True)
                    Voy_insert = True
                    ' In pass 2 an ANT document that the user already has in Dc1 with the same
                    ' DOC, TIP, number and NRC is not inserted again.
                    If i = 2 And Q("DOC" & Dc1) = "ANT" Then    'Si estamos iterando sobre ANT directos
                        Dr2 = Datos.Sel("SELECT COUNT(*) FROM " & Dc1 & " WHERE USU" & Dc1 & " = '" & Replace(Glo_Usu, "'", "''") & "' AND DOC" & Dc1 & " = '" & Texto_Sql(Q("DOC" & Dc1)) & "' AND TIP" & Dc1 & " = '" & Texto_Sql(Q("TIP" & Dc1)) & "' AND " & Dc4 & Dc1 & " = " & Q(Dc4 & Dc1) & " AND NRC" & Dc1 & " = " & Q("NRC" & Dc1),,,,,,, False)
                        If Dr2.Tables(0).Rows(0)(0) > 0 Then Voy_insert = False 'Si ya existe un documento en DC1 no duplico
                    End If
                    If Con_rebuelta AndAlso Eor = "R" Then  'Si es pendiente de contabilizar sólo grabo (o doy nuevas altas) si la FC está ESTCPR '', 'P', está pagado
                        Dr2 = Datos.Sel("SELECT ESTCFP FROM CFP WHERE DOCCFP = '" & Texto_Sql(Q("DOC" & Dc1)) & "' AND TIPCFP = '" & Texto_Sql(Q("TIP" & Dc1)) & "' AND NUMCFP = " & Q(Dc4 & Dc1),,,,,,, False)
                        ' The insert is dropped only when exactly one CFP row is found and its
                        ' ESTCFP is "P". No row, or several rows, still inserts.
                        If Dr2.Tables(0).Rows.Count = 1 Then If Cadena(Dr2.Tables(0).Rows(0)(0)) = "P" Then Voy_insert = False
                    End If
                    If Voy_insert Then Datos.Graba(Dc1, Q)
Siguiente:
                Next
            Next
        Else    'if busqueda_especial <> "COBP"                SOLO EN EL CASO DE CAMBIO DE POSICION
            ' When Par("PORTA") is "S", the COBP path stops here and jumps to SALE.
            If Par("PORTA") = "S" Then
                MsgBox("Esta opción debe usarse sólo desde el servidor y no desde los portátiles")
                GoTo SALE
            End If
            ' Condiciones is appended unchanged after the ESTCCOB filter. CAR is joined on
            ' document, type, number and NRC to bring in FPACAR.
            Sql = "SELECT COB.*,FPACAR FROM COB INNER JOIN CAR ON DOCCOB = DOCCAR AND TIPCOB = TIPCAR AND CDCCOB = CDCCAR AND NRCCOB = NRCCAR WHERE ESTCCOB = 'P' AND " & Condiciones
            Dr = Datos.Sel(Sql,,,,,,, False)
            For Each R In Dr.Tables(0).Rows
                Q = Datos.New_row(Dc1)     'FICHEROS DE PREACONTABILIZACIONES COBROS
                Q("USU" & Dc1) = Glo_Usu
                ' As in the first path, the code is one more than Max_Campo's result, read for
                ' each row.
                Q("COD" & Dc1) = 1 + Datos.Max_Campo(Dc1, "COD" & Dc1)
                Q("DOC" & Dc1) = R("DOCCOB")
                Q("TIP" & Dc1) = R("TIPCOB")
                Q(Dc4 & Dc1) = R(Dc4 & "COB")
                Q("NRC" & Dc1) = R("NRCCOB")
                Q("ORD" & Dc1) = R("ORDCOB")
                Q("BDE" & Dc1) = R("BDECOB")
                Q("FPA" & Dc1) = R("FPACOB")
                Q("VTO" & Dc1) = R("FEVCOB")
                Q("IMP" & Dc1) = R("IMPCOB")
                ' This path stores today's date in FEC and copies IMP and ESTC straight from COB.
                Q("FEC" & Dc1) = System.DateTime.Today
                Q("ESTC" & Dc1) = R("ESTCCOB")
                Q("CON" & Dc1) = Min_Con
                Q("TAL" & Dc1) = R("TALCOB")
                QuitarNulos(Q, True)
                Datos.Graba(Dc1, Q)
            Next
        End If
' Every early exit jumps here, so Rnormal follows the Rarena call at the start on each normal
' return.
SALE:
        Rnormal()
    End Sub

    ''' <summary>
    ''' Turns Nothing or DBNull into "" and doubles single quotes. For example, D'A becomes D''A.
    ''' </summary>
    Private Shared Function Texto_Sql(ByVal Valor As Object) As String
        If Valor Is Nothing OrElse IsDBNull(Valor) Then Return ""
        Return Replace(Valor.ToString(), "'", "''")
    End Function

End Class
