Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' Copies rows from a source into a destination table and returns "SI" when it runs to the end,
    ''' or "NO" on an early exit. A non-empty Codigo loads the settings from its CFGTRA row, and the
    ''' other parameters are then mostly ignored. An empty Codigo takes MOrigen, MTablaOrigen,
    ''' MCamposOri, MDestino, MTablaDest, MCamposDest and MGraba as given. The source can be an
    ''' Access file, a pipe-delimited SQL Server string, a text file or FTP. The destination can be
    ''' Access, SQL Server or FTP.
    ''' </summary>
    Private Function Procesa_Traspaso(Codigo As String, Cond As String, MOrigen As String, MDestino As String, MTablaOrigen As String, MTablaDest As String, MGraba As String, MCamposOri As String, MCamposDest As String, MAccionesFinal As String, Password As String) As String
        Dim MOkPasa As Boolean
        Dim MOk, MEsSql, MTieMul, MEsta, MConect, MSiempreabierta, Mdep As Boolean
        Dim MDsMod2, MDsMod1, MDsMod3, MDsOrigen, MDsDestino As DataSet
        Dim MFilaMod As DataRow
        Dim MCampos() As String
        Dim MCampo, MEnMay As String
        Dim MFilOri As DataRow
        Dim I As Short
        Dim MY1, MHa As Integer
        Dim MTxtOrigen, MTxtDest, MTxtAde, M2Ori, M2Dest, M2DestBd, M2Bata, M2Yard, M2Usuar, MFCampos, MAcciones, MAviso, MMens, MCampNulos, MCamp As String
        Dim MTabla As DataTable = New DataTable()
        Dim MColumna As DataColumn = New DataColumn()
        ' This check runs before any global state is changed, so returning here needs no restore.
        If Par("PORTA") = "S" And Ejecutando_Tarea Then
            If Not My.Computer.Network.IsAvailable() Then
                Return "NO"
            End If
        End If
        ' Agent filters in Cond are widened by plain text replacement so they also match the
        ' second agent field. Only exact substrings such as "AGECLI = 70" match, so other spacing
        ' is left as it is. Subqueries are written with XHERE so that the later checks for WHERE
        ' in Cond do not see them. XHERE is turned back into WHERE just before a SQL Server source
        ' is queried.
        If Empresa("IXNERIO") And Par("PORTA") = "S" Then
            ' When TIE is 70, the general replacement below matches again inside the text already
            ' widened here. That nests the same OR term, and the rows selected stay the same.
            If Valor(Par("TIE")) = 70 Then
                Cond = Replace(Cond, "AGECLI = 70", "(AGECLI = 70 OR ISNULL(AG2CLI,0) = 70) ")
                Cond = Replace(Cond, "AGECAR = 70", "(AGECAR = 70 OR CLICAR IN (SELECT CODCLI FROM CLI XHERE AG2CLI = 70) ) ")
                Cond = Replace(Cond, "AGECOB = 70", "(AGECOB = 70 OR CLICOB IN (SELECT CODCLI FROM CLI XHERE AG2CLI = 70) ) ")
                Cond = Replace(Cond, "AGECPC = 70", "(AGECPC = 70 OR AGECPC IN (SELECT CODCLI FROM CLI XHERE AG2CLI = 70) ) ")
            End If
            Cond = Replace(Cond, "AGECLI = " & Par("TIE"), "(AGECLI = " & Par("TIE") & " OR ISNULL(AG2CLI,0) = " & Par("TIE") & ") ")
            Cond = Replace(Cond, "AGECAR = " & Par("TIE"), "(AGECAR = " & Par("TIE") & " OR CLICAR IN (SELECT CODCLI FROM CLI XHERE AG2CLI = " & Par("TIE") & ") ) ")
            Cond = Replace(Cond, "AGECOB = " & Par("TIE"), "(AGECOB = " & Par("TIE") & " OR CLICOB IN (SELECT CODCLI FROM CLI XHERE AG2CLI = " & Par("TIE") & ") ) ")
            Cond = Replace(Cond, "AGECPC = " & Par("TIE"), "(AGECPC = " & Par("TIE") & " OR AGECPC IN (SELECT CODCLI FROM CLI XHERE AG2CLI = " & Par("TIE") & ") ) ")
            ' Any agent code from 1 to 1000 that does not exist yet gets a placeholder row. CPC
            ' rows are then limited to clients that exist locally. Example: local clients 5 and 9
            ' build " CLICPC IN (5,9)" once the trailing comma is cut.
            If Codigo = "CEN-TIE-CPC" Or Codigo = "CEN-TIE-DPC" Then
                For I = 1 To 1000
                    If Not Existe_Age(I) Then
                        Sql("INSERT INTO AGE(CODAGE,NOMAGE) VALUES (" & I & ",'CREADO POR RECEPCIÓN DE PEDIDOS')", "")
                    End If
                Next
                Dim DsClis As DataSet
                DsClis = Sel("SELECT CODCLI FROM CLI", "", "")
                Dim LosClis As String
                LosClis = " CLICPC IN ("
                For Each FilaCli As DataRow In DsClis.Tables(0).Rows
                    LosClis += FilaCli("CODCLI") & ","
                Next
                LosClis = Mid(LosClis, 1, Len(LosClis) - 1) & ")"
                ' This replacement opens a parenthesis after OR, and the wrapping on the next line
                ' closes it after the appended client list. Both edits must change together, or
                ' the condition stops balancing.
                Cond = Replace(Cond, "AGECPC = " & Par("TIE"), "AGECPC = " & Par("TIE") & " OR ( " & LosClis)
                Cond = "(" & Cond & ") AND " & LosClis & " ) "

            End If
        End If
        ' Only users whose name starts with TAREAS, administrators, PORTA installations and one
        ' configured company get past this point. Everyone else gets a message and "NO".
        If Mid(Glo_Usu, 1, 6) <> "TAREAS" And Not Glo_EsAdmin And Par("PORTA") <> "S" And Not Empresa("NORRALIN") Then
            MsgBox("Sólo el usuario ADMIN puede realizar traspasos de información")
            Return "NO"
        End If
        ' For TIE 88, any condition that mentions TC1 is dropped to select everything. Comparisons
        ' with 88 become "> 0", so "AGECLI = 88" turns into "AGECLI > 0".
        If CDbl(Par("TIE")) = 88 Then
            If InStr(Cond, "TC1") > 0 Then
                Cond = "1=1"
            End If
            If InStr(Cond, " = 88") > 0 Then
                Cond = Replace(Cond, " = 88", " > 0")
            End If
        End If
        MEsta = False
        MDsMod2 = Nothing
        MDsMod1 = Nothing
        MTxtDest = ""
        MDsMod3 = Nothing
        MDsOrigen = Nothing
        MMens = ""
        ' This is paired with the Rnormal call before the final return. It is skipped for
        ' unattended PORTA tasks.
        If Not (Par("PORTA") = "S" And Ejecutando_Tarea) Then Rarena()
        ' The check for WHERE ignores case, and subqueries held as XHERE do not trigger it.
        ' Example: "CODART > 5" becomes "WHERE CODART > 5". An empty Cond stays empty.
        If Not Nada(Cond) Then
            If InStr(UCase(Cond), "WHERE") = 0 Then Cond = "WHERE " & Cond
        End If
        ' MOkPasa chooses where the settings come from for the rest of the method: the CFGTRA row
        ' when a code is given, the parameters otherwise.
        If Not Nada(Codigo) Then
            MOkPasa = True
            Msg1.Text = Codigo & " Leyendo datos....."
            Mensaje_Ayuda = ""
            iMensaje_Ayuda = 0
            Application.DoEvents()
        Else
            MOkPasa = False
            Msg1.Text = MTablaOrigen & " Leyendo datos....."
            Mensaje_Ayuda = ""
            iMensaje_Ayuda = 0
            Application.DoEvents()
        End If
        'LEO TABLA DE TRASPASO
        If MOkPasa Then
            ' These two codes rebuild their own CFGTRA row on every call by deleting it and
            ' inserting it again. Edits to those rows do not survive the next run.
            If Codigo = "ART-JALTEDOR" Then
                Sql("DELETE FROM CFGTRA WHERE CODCFGTRA = '" & Codigo & "'")
                MFilaMod = New_row("CFGTRA")
                MFilaMod("CODCFGTRA") = Codigo
                MFilaMod("DESCFGTRA") = "Artículos (jaltedor) --------> dordevia"
                MFilaMod("EN1CFGTRA") = AppDrive & "\SOFYSDAT\JALTEDOR\BRALETRO.MDB"
                MFilaMod("EN2CFGTRA") = "ART"
                MFilaMod("EN3CFGTRA") = "SELECT CODART, DESART, TE1ART,TE2ART,FAMART,PV1ART,PROART,DT1ART FROM ART"
                MFilaMod("SA1CFGTRA") = "BRALETRO.MDB"
                MFilaMod("SA2CFGTRA") = "ART"
                MFilaMod("SA3CFGTRA") = "CODART,DESART,TE1ART,TE2ART,FAMART,PV1ART,PROART,ENVART"
                QuitarNulos(MFilaMod, True, False)
                Graba("CFGTRA", MFilaMod)
            End If
            If Codigo = "FAM-JALTEDOR" Then
                Sql("DELETE FROM CFGTRA WHERE CODCFGTRA = '" & Codigo & "'")
                MFilaMod = New_row("CFGTRA")
                MFilaMod("CODCFGTRA") = Codigo
                MFilaMod("DESCFGTRA") = "Famílias (jaltedor) --------> dordevia"
                MFilaMod("EN1CFGTRA") = AppDrive & "\SOFYSDAT\JALTEDOR\BRALETRO.MDB"
                MFilaMod("EN2CFGTRA") = "FAM"
                MFilaMod("EN3CFGTRA") = "SELECT CODFAM,NOMFAM FROM FAM"
                MFilaMod("SA1CFGTRA") = "BRALETRO.MDB"
                MFilaMod("SA2CFGTRA") = "FAM"
                MFilaMod("SA3CFGTRA") = "CODFAM,NOMFAM"
                QuitarNulos(MFilaMod, True, False)
                Graba("CFGTRA", MFilaMod)
            End If
            MTxtDest = ""
            ' The quote in Codigo is doubled for the lookup. A missing table or a missing row
            ' gives a message and "NO".
            MDsMod3 = Sel("SELECT * FROM CFGTRA WHERE CODCFGTRA = '" & Replace(Codigo, "'", "''") & "'")
            If MDsMod3.Tables.Count = 0 Then
                MsgBox("Código trasvase " & Codigo & " no encontrado")
                Return "NO"
            Else
                If MDsMod3.Tables(0).Rows.Count = 0 Then
                    MsgBox("Código trasvase " & Codigo & " no encontrado")
                    Return "NO"
                End If
            End If
            ' MTxtDest keeps the configuration code. The progress text and the special IMPCAR case
            ' for CEN-TIE-CAR use it.
            MTxtDest = MDsMod3.Tables(0).Rows(0)("CODCFGTRA")
            QuitarNulos(MDsMod3.Tables(0).Rows(0))
            ' A configuration of type "S" is handed whole, with Cond, to
            ' Procesa_Traspaso_SqlInstruc. It returns "NO" here without copying any rows.
            If Cadena(MDsMod3.Tables(0).Rows(0)("TIPCFGTRA")) = "S" Then
                Procesa_Traspaso_SqlInstruc(MDsMod3.Tables(0).Rows(0), Cond)
                Return "NO"
            End If
            ' INICFGTRA holds SQL instructions that run before the source is read.
            MTxtOrigen = Cadena(MDsMod3.Tables(0).Rows(0)("INICFGTRA"))
            If Not Nada(MTxtOrigen) Then
                Ejecuta_Instrucciones_Sql(MTxtOrigen)
            End If
            M2Ori = Traduce_Campos(Cadena(MDsMod3.Tables(0).Rows(0)("EN1CFGTRA")))
            If M2Ori = "" Then M2Ori = Traduce_Campos(Cadena(MOrigen))
        Else
            M2Ori = Traduce_Campos(Cadena(MOrigen))
        End If
        ' Lower-case Access extensions are upper-cased so the ".MDB" and ".ACCDB" checks below
        ' match.
        If InStr(M2Ori, ".mdb") > 0 Or InStr(M2Ori, ".accdb") > 0 Then M2Ori = UCase(M2Ori)
        ' An empty source means the current database. That is either a pipe string of kind,
        ' server, catalog, user and password, or the local Access file under Glo_PathSin.
        If M2Ori = "" Then
            If SqlServer Then
                M2Ori = "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & Glo_SqlPass
            Else
                M2Ori = Glo_PathSin & "BRALETRO.MDB"
            End If
        End If
        ' MOk keeps the previous No_Carga_Ram so it can be put back at the end and on the exit for
        ' a wrong data definition.
        MOk = No_Carga_Ram
        No_Carga_Ram = True
        If MOkPasa Then
            ' M2Yard is the source query. When the text contains neither SELECT nor FROM, it is
            ' taken as a field list. Example: "CODFAM,NOMFAM" with table FAM becomes "SELECT
            ' CODFAM,NOMFAM FROM FAM".
            M2Bata = Cadena(MDsMod3.Tables(0).Rows(0)("EN2CFGTRA"))
            M2Yard = Traduce_Campos(Cadena(MDsMod3.Tables(0).Rows(0)("EN3CFGTRA")))
            If InStr(M2Yard, "SELECT") = 0 And InStr(M2Yard, "FROM") = 0 Then M2Yard = "SELECT " & Quita_Parentesis(M2Yard) & " FROM " & MDsMod3.Tables(0).Rows(0)("EN2CFGTRA")
            M2Dest = UCase(Cadena(MDsMod3.Tables(0).Rows(0)("SA2CFGTRA")))
        Else
            M2Bata = MTablaOrigen
            M2Yard = Traduce_Campos(Cadena(MCamposOri))
            If InStr(M2Yard, "SELECT") = 0 And InStr(M2Yard, "FROM") = 0 Then M2Yard = "SELECT " & Quita_Parentesis(M2Yard) & " FROM " & MTablaOrigen
            M2Dest = UCase(Cadena(MTablaDest))
        End If
        ' If the source query already filters, every WHERE in Cond becomes AND. Example: "... FROM
        ' ART WHERE FAMART = 1" with "WHERE CODART > 5" gives "... WHERE FAMART = 1 AND CODART >
        ' 5".
        If InStr(M2Yard, "WHERE") > 0 And InStr(Cond, "WHERE") > 0 Then Cond = Replace(Cond, "WHERE", "AND")
        ' For Access, Cond is appended directly in the call, and the Password opens the file.
        If InStr(M2Ori, ".MDB") > 0 Or InStr(M2Ori, ".ACCDB") > 0 Then
            MDsOrigen = Sel_Mdb(M2Yard & " " & Cond, M2Ori, Password)
        End If
        ' Usa_Conexion is cleared for the read and restored at the end of this branch. Get_Campos
        ' splits the pipe string from index 1 as kind, server, catalog, user and password. A
        ' password containing "##" is replaced by what Des_Catalogo_Usuario_Password returns for
        ' the catalog.
        If InStr(M2Ori, "SQLSERVER") > 0 Then
            MEsSql = Usa_Conexion
            Usa_Conexion = False
            MCampos = Get_Campos(M2Ori)
            If UBound(MCampos) >= 5 Then
                MCampos(2) = Servidor_Ok(MCampos(2))
                If InStr(MCampos(5), "##") > 0 Then
                    MCampos(5) = Des_Catalogo_Usuario_Password(MCampos(3), MCampos(5))
                End If
                M2Ori = MCampos(1) & "|" & MCampos(2) & "|" & MCampos(3) & "|" & MCampos(4) & "|" & MCampos(5)
            End If
            Cond = Quita_and_final(Cond)
            ' The IMPCAR column is swapped for an expression that subtracts FN_VIMPCOB and is
            ' aliased back to IMPCAR, so the destination still finds IMPCAR. This only matches
            ' when IMPCAR has a comma on both sides in the list.
            If Codigo = "CEN-TIE-CAR" Then
                M2Yard = Replace(M2Yard, ",IMPCAR,", ",IMPCAR-DBO.FN_VIMPCOB(DOCCAR,TIPCAR,CDCCAR,NRCCAR) AS IMPCAR,")
            End If
            M2Yard = Replace(M2Yard, "AGECLI = 88 AND", "")
            Cond = Replace(Cond, "XHERE", "WHERE")
            ' When Cond has OR terms but no WHERE of its own, the query's WHERE gets an opening
            ' parenthesis and Cond starts with the closing one. This encloses the query's own
            ' filter before Cond's terms. A leftover "AND OR" is collapsed to "OR".
            If InStr(Cond, "OR ") > 0 And InStr(Cond, "WHERE") = 0 Then
                Cond = Replace(Cond, "AND OR", "OR")
                Cond = ") " & Cond
                M2Yard = Replace(M2Yard, "WHERE", "WHERE (")
            End If
            ' The condition goes before GROUP BY so it filters rows before grouping. Otherwise it
            ' is appended at the end.
            If InStr(M2Yard, "GROUP BY") > 0 Then
                M2Yard = Replace(M2Yard, "GROUP BY", " " & Cond & " GROUP BY")
            Else
                M2Yard += " " & Cond
            End If
            ' For this configuration, every agent in the source is saved locally before the main
            ' read.
            If Empresa("IXNERIO") And Par("PORTA") = "S" AndAlso Valor(Par("TIE")) = 70 Then
                MDsOrigen = Sel("SELECT CODAGE, NOMAGE FROM AGE", "", Genera_Cnn(M2Ori))
                For Each FilaCli As DataRow In MDsOrigen.Tables(0).Rows
                    Graba("AGE", FilaCli)
                Next
            End If
            ' A result with no tables counts as failure. The message appears only in interactive
            ' use outside PORTA.
            MDsOrigen = Sel(M2Yard, "", Genera_Cnn(M2Ori))
            If MDsOrigen.Tables.Count = 0 Then
                If Par("PORTA") <> "S" And Not Ejecutando_Tarea Then MsgBox("PROCESA_TRASPASO" & vbCrLf & "Servidor o datos origen incorrectos" & vbCrLf & vbCrLf & M2Yard & vbCrLf & vbCrLf & M2Ori)
                Return "NO"
            End If
            ' This is an empty copy of the local destination table's shape. It is used later to
            ' find columns that a SQL Server destination lacks.
            MDsMod1 = Sel("SELECT * FROM " & M2Dest & " WHERE 1=0")
            Usa_Conexion = MEsSql
        End If
        ' An FTP source is downloaded under the name in M2Bata and loaded into M2Dest by
        ' Recibe_1_Fic_Asc. No row loop runs for it here.
        If InStr(M2Ori, "FTP|") > 0 Then
            Recibe_1_Fichero_ftp(M2Bata, "ftp.transfer.example", "user@transfer.example", "FTP_PASSWORD", "/html/ficheros/zclientes")
            Recibe_1_Fic_Asc(M2Dest, 0, False, "S", M2Bata, "N", IdPantalla)
        Else
            ' Text sources get a new table of string columns, each named from the first six
            ' characters of a field in the query. Fields are read from index 1.
            If InStr(M2Ori, ".ASC") > 0 Or InStr(M2Ori, ".PRN") > 0 Or InStr(M2Ori, ".TXT") > 0 Then
                MCampos = Get_Campos(Quita_Parentesis(M2Yard))
                MTabla = New DataTable()
                For I = 1 To UBound(MCampos)
                    MColumna = New DataColumn()
                    MColumna.DataType = Type.GetType("System.String")
                    MColumna.ColumnName = Mid(MCampos(I), 1, 6)
                    MTabla.Columns.Add(MColumna)
                Next
                If MDsOrigen Is Nothing Then MDsOrigen = New DataSet()
                MDsOrigen.Tables.Add(MTabla)
            End If
            If MOkPasa Then
                MTxtAde = Cadena(MDsMod3.Tables(0).Rows(0)("GRACFGTRA"))
            Else
                MTxtAde = MGraba
            End If
            ' A grabado mode of "S" is passed to Graba as an empty string.
            If MTxtAde = "S" Then MTxtAde = ""
            ' Depura_Fic is saved, cleared, and set again only by a developer's answer or by
            ' DEPURA in OBSCFGTRA. It is restored at the end.
            Mdep = Depura_Fic
            Depura_Fic = False
            If Not Ejecutando_Tarea And (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                If Not Nada(Codigo) Then
                    If vbYes = MsgBox("Procesando " & Codigo & " ¿Genera depuración?", vbYesNo + vbDefaultButton2) Then
                        Depura_Fic = True
                    End If
                Else
                    If vbYes = MsgBox("Procesando desde " & MTablaOrigen & " ¿Genera depuración?", vbYesNo + vbDefaultButton2) Then
                        Depura_Fic = True
                    End If
                End If
            End If
            If MOkPasa Then
                M2DestBd = Traduce_Campos(Cadena(MDsMod3.Tables(0).Rows(0)("SA1CFGTRA")))
                If InStr(Cadena(MDsMod3.Tables(0).Rows(0)("OBSCFGTRA")), "DEPURA") > 0 Then Depura_Fic = True
            Else
                M2DestBd = MDestino
            End If
            If M2DestBd = "" Then
                If SqlServer Then
                    M2DestBd = "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & Glo_SqlPass
                Else
                    M2DestBd = Glo_PathSin & "BRALETRO.MDB"
                End If
            End If
            ' An Access destination saves four connection globals, then points the global
            ' connection at the destination file. Every exit from this branch must put them back
            ' in the same order used after the loop.
            If InStr(M2DestBd, ".MDB") > 0 Then
                MConect = Conexion_Siempre_Config
                MEsSql = Usa_Conexion
                MSiempreabierta = Siempre_Abierta
                MTieMul = SqlServer
                SqlServer = False
                Conexion_Siempre_Config = False
                Conecta(Genera_Cnn(M2DestBd))
                Siempre_Abierta = True
                Conexion_Abre()
                Usa_Conexion = True
                If MOkPasa Then
                    ' An empty destination field list means "*". The WHERE 1=0 query returns only
                    ' columns, which serve as the shape for new rows.
                    If Nada(Cadena(MDsMod3.Tables(0).Rows(0)("SA3CFGTRA"))) Then MDsMod3.Tables(0).Rows(0)("SA3CFGTRA") = "*"
                    MFCampos = Quita_Especiales(Quita_Parentesis(Traduce_Campos(Cadena(MDsMod3.Tables(0).Rows(0)("SA3CFGTRA")))))
                    MDsDestino = Sel("SELECT " & MFCampos & " FROM " & M2Dest & " WHERE 1=0")
                Else
                    If Cadena(MCamposDest) = "" Then MCamposDest = "*"
                    MFCampos = Quita_Especiales(Quita_Parentesis(Cadena(MCamposDest)))
                    MDsDestino = Sel("SELECT " & MFCampos & " FROM " & M2Dest & " WHERE 1=0")
                End If
                MDsDestino.Tables(0).TableName = M2Dest
                ' With "*", the field list is built from the destination's own column names in
                ' upper case. Example: columns CODFAM and NOMFAM give "CODFAM,NOMFAM".
                If MFCampos = "*" Then
                    MCamp = ""
                    For I = 0 To MDsDestino.Tables(0).Columns.Count - 1
                        MCamp += UCase(MDsDestino.Tables(0).Columns(I).ColumnName) & ","
                    Next
                    MCamp = Mid(MCamp, 1, Len(MCamp) - 1)
                    MCampos = Get_Campos_Coma(MCamp)
                Else
                    MCampos = Get_Campos_Coma(MFCampos)
                End If
                For I = 1 To UBound(MCampos)
                    MCampos(I) = Trim(MCampos(I))
                Next
                MHa = 0
                ' This exit restores the connection globals, No_Carga_Ram and Depura_Fic before
                ' returning "NO".
                If MDsOrigen.Tables.Count = 0 Then
                    MsgBox("Definición incorrecta de datos")
                    SqlServer = MTieMul
                    Conecta(Genera_Cnn())
                    Usa_Conexion = MEsSql
                    Conexion_Siempre_Config = MConect
                    Siempre_Abierta = MSiempreabierta
                    If SqlServer Then Conexion_Cierra()
                    If Conexion_Siempre_Config Then Conecta(Genera_Cnn("CONFIG.MDB"))
                    If Siempre_Abierta Then Conexion_Abre()
                    No_Carga_Ram = MOk
                    Depura_Fic = Mdep
                    Return "NO"
                End If
                For Each MFilOri In MDsOrigen.Tables(0).Rows
                    MHa += 1
                    If MTxtDest <> "" Then
                        Msg1.Text = MTxtDest & " Procesando registro " & MHa & " de " & MDsOrigen.Tables(0).Rows.Count
                    Else
                        Msg1.Text = M2Dest & " Procesando registro " & MHa & " de " & MDsOrigen.Tables(0).Rows.Count
                    End If
                    Mensaje_Ayuda = ""
                    iMensaje_Ayuda = 0
                    Application.DoEvents()
                    Rarena()
                    QuitarNulos(MFilOri)
                    If MOkPasa Then
                        MAcciones = Cadena(MDsMod3.Tables(0).Rows(0)("AORCFGTRA"))
                    Else
                        MAcciones = ""
                    End If
                    ' AORCFGTRA actions work on the source row through the shared Fila_Comun. The
                    ' row is read back afterwards, so the actions can change or replace it.
                    If MAcciones <> "" Then
                        Fila_Comun = MFilOri
                        Procesa_Acciones(MAcciones)
                        MFilOri = Fila_Comun
                    End If
                    MFilaMod = MDsDestino.Tables(0).NewRow
                    For I = 1 To UBound(MCampos)
                        ' For numeric columns, the first colon becomes a decimal comma and later
                        ' colons are removed, keeping at most 20 characters after it. Example:
                        ' "10:30" becomes "10,30" before Valor. A "P.M." marker adds 12 to the
                        ' result.
                        If MFilaMod.Table.Columns(MCampos(I)).DataType.ToString = "System.Decimal" Or MFilaMod.Table.Columns(MCampos(I)).DataType.ToString = "System.Single" Or MFilaMod.Table.Columns(MCampos(I)).DataType.ToString = "System.Double" Then
                            MCampo = MFilOri(I - 1)
                            MEnMay = UCase(MCampo)
                            For MY1 = 1 To Len(MCampo)
                                If Mid(MCampo, MY1, 1) = ":" Then
                                    MCampo = Mid(MCampo, 1, MY1 - 1) & "," & Replace(Mid(MCampo, MY1 + 1, 20), ":", "")
                                    Exit For
                                End If
                            Next
                            MFilaMod(MCampos(I)) = Valor(MCampo)
                            If InStr(MEnMay, "P.M.") > 0 Then MFilaMod(MCampos(I)) += 12
                        Else
                            ' For Access, double quotes become single quotes. Strings longer than
                            ' Lon_Campo are cut to that length with a Yes/No warning. Answering No
                            ' adds the field to MMens, so later rows are cut without asking again.
                            MFilaMod(MCampos(I)) = MFilOri(I - 1)
                            If Not SqlServer Then
                                If Not MFilaMod(MCampos(I)) Is System.DBNull.Value Then
                                    MFilaMod(MCampos(I)) = Replace(MFilaMod(MCampos(I)), "" & Chr(34) & "", Chr(39))
                                    If MFilaMod.Table.Columns(MCampos(I)).DataType.ToString = "System.String" Then
                                        If Lon_Campo(MCampos(I)) <> -1 Then
                                            If Not MFilaMod(MCampos(I)) Is System.DBNull.Value Then
                                                If Len(MFilaMod(MCampos(I))) > Lon_Campo(MCampos(I)) Then
                                                    MAviso = "Se trunca el valor : " & MCampos(I) & " -" & MFilaMod(MCampos(I)) & "- de longitud " & Len(MFilaMod(MCampos(I))) & vbCr & "- pasa a -"
                                                    MFilaMod(MCampos(I)) = Mid(MFilaMod(MCampos(I)), 1, Lon_Campo(MCampos(I)))
                                                    MAviso = MAviso & MFilaMod(MCampos(I)) & "- de longitud " & Len(MFilaMod(MCampos(I)))
                                                    If InStr(MMens, MCampos(I)) = 0 Then
                                                        If vbYes <> MsgBox(MAviso & vbCr & "Pulse en No para que no avise de este truncamiento", vbYesNo) Then
                                                            MMens = MMens & "," & MCampos(I)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' In this branch, the ADECFGTRA actions change the destination row before it
                    ' is saved.
                    If MOkPasa Then
                        MAcciones = Cadena(MDsMod3.Tables(0).Rows(0)("ADECFGTRA"))
                    Else
                        MAcciones = ""
                    End If
                    If MAcciones <> "" Then
                        Fila_Comun = MFilaMod
                        Procesa_Acciones(MAcciones)
                        MFilaMod = Fila_Comun
                    End If
                    QuitarNulos(MFilaMod, True, False)
                    Graba(M2Dest, MFilaMod, MTxtAde)
                    ' Article rows that carry DESART are also passed to Crea_Pal with their code
                    ' and description.
                    If M2Dest = "ART" And MFilaMod.Table.Columns.IndexOf("DESART") <> -1 Then
                        Crea_Pal(MFilaMod("CODART"), MFilaMod("DESART"), "", "", "", "")
                    End If
                Next
                ' This puts the default connection and the saved flags back, closing or reopening
                ' it as those flags require.
                SqlServer = MTieMul
                Conecta(Genera_Cnn())
                Usa_Conexion = MEsSql
                Conexion_Siempre_Config = MConect
                Siempre_Abierta = MSiempreabierta
                If SqlServer Then
                    Conexion_Cierra()
                End If
                If Conexion_Siempre_Config Then
                    Conecta(Genera_Cnn("CONFIG.MDB"))
                End If
                If Siempre_Abierta Then
                    Conexion_Abre()
                End If
            End If
            ' A SQL Server destination repeats the password handling used for the source. M2Usuar
            ' is the connection string that every destination query and Conecta call below uses.
            If InStr(M2DestBd, "SQLSERVER") > 0 Then
                MCampos = Get_Campos(M2DestBd)
                If UBound(MCampos) >= 5 Then
                    MCampos(2) = Servidor_Ok(MCampos(2))
                    If InStr(MCampos(5), "##") > 0 Then
                        MCampos(5) = Des_Catalogo_Usuario_Password(MCampos(3), MCampos(5))
                    End If
                    M2DestBd = MCampos(1) & "|" & MCampos(2) & "|" & MCampos(3) & "|" & MCampos(4) & "|" & MCampos(5)
                End If
                M2Usuar = Genera_Cnn(M2DestBd)
                MEsSql = Usa_Conexion
                Usa_Conexion = False
                If MOkPasa Then
                    If Nada(Cadena(MDsMod3.Tables(0).Rows(0)("SA3CFGTRA"))) Then MDsMod3.Tables(0).Rows(0)("SA3CFGTRA") = "*"
                    MFCampos = Quita_Especiales(Quita_Parentesis(Traduce_Campos(Cadena(MDsMod3.Tables(0).Rows(0)("SA3CFGTRA")))))
                    MDsDestino = Sel("SELECT " & MFCampos & " FROM " & M2Dest & " WHERE 1=0", "", M2Usuar)
                Else
                    MDsDestino = Sel("SELECT " & Quita_Especiales(Quita_Parentesis(Traduce_Campos(Cadena(MCamposDest)))) & " FROM " & M2Dest & " WHERE 1=0", "", M2Usuar)
                End If
                If MDsDestino.Tables.Count = 0 Then
                    MsgBox("Servidor o datos destino incorrectos")
                    Return "NO"
                End If
                ' MDsMod2 holds every destination column, not only the listed ones. It is compared
                ' with the local shape below.
                MDsMod2 = Sel("SELECT * FROM " & M2Dest & " WHERE 1=0", "", M2Usuar)
                MDsDestino.Tables(0).TableName = M2Dest
                ' Usa_Conexion is restored, then saved again with the other three flags before the
                ' global connection switches to the destination.
                Usa_Conexion = MEsSql
                MConect = Conexion_Siempre_Config
                MEsSql = Usa_Conexion
                MSiempreabierta = Siempre_Abierta
                MTieMul = SqlServer
                SqlServer = True
                Siempre_Abierta = False
                Usa_Conexion = False
                Conecta(M2Usuar)
                ' Each local column missing on the destination is added as ",NAME," and passed to
                ' Graba. Example: a local EXTRA column absent remotely gives ",EXTRA,". The list
                ' stays empty unless the source was SQL Server.
                MCampNulos = ""
                If Not (MDsMod1 Is Nothing) Then
                    If Not (MDsMod1.Tables.Count = 0) Then
                        For I = 0 To MDsMod1.Tables(0).Columns.Count - 1
                            If MDsMod2.Tables(0).Columns.IndexOf(MDsMod1.Tables(0).Columns(I).ColumnName) = -1 Then
                                MCampNulos += "," & UCase(MDsMod1.Tables(0).Columns(I).ColumnName) & ","
                            End If
                        Next
                    End If
                End If
                If MOkPasa Then
                    MFCampos = Quita_Especiales(Quita_Parentesis(Traduce_Campos(Cadena(MDsMod3.Tables(0).Rows(0)("SA3CFGTRA")))))
                Else
                    MFCampos = Quita_Especiales(Quita_Parentesis(MCamposDest))
                End If
                If MFCampos = "*" Then
                    MCamp = ""
                    For I = 0 To MDsDestino.Tables(0).Columns.Count - 1
                        MCamp += UCase(MDsDestino.Tables(0).Columns(I).ColumnName) & ","
                    Next
                    MCamp = Mid(MCamp, 1, Len(MCamp) - 1)
                    MCampos = Get_Campos_Coma(MCamp)
                Else
                    MCampos = Get_Campos_Coma(MFCampos)
                End If
                For I = 1 To UBound(MCampos)
                    MCampos(I) = Trim(MCampos(I))
                Next
                MHa = 0
                If MDsOrigen.Tables.Count > 0 Then
                    For Each MFilOri In MDsOrigen.Tables(0).Rows
                        MHa += 1
                        If MTxtDest <> "" Then
                            Msg1.Text = MTxtDest & " Procesando registro " & MHa & " de " & MDsOrigen.Tables(0).Rows.Count
                        Else
                            Msg1.Text = M2Dest & " Procesando registro " & MHa & " de " & MDsOrigen.Tables(0).Rows.Count
                        End If
                        Mensaje_Ayuda = ""
                        iMensaje_Ayuda = 0
                        Application.DoEvents()
                        If Not (Par("PORTA") = "S" And Ejecutando_Tarea) Then Rarena()
                        QuitarNulos(MFilOri)
                        If MOkPasa Then
                            MAcciones = Cadena(MDsMod3.Tables(0).Rows(0)("AORCFGTRA"))
                        Else
                            MAcciones = ""
                        End If
                        ' The actions run against the default connection and then reconnect to the
                        ' destination, because the global connection points at the destination
                        ' during the loop.
                        If MAcciones <> "" Then
                            Fila_Comun = MFilOri
                            Conecta(Genera_Cnn())
                            Procesa_Acciones(MAcciones)
                            Conecta(M2Usuar)
                            MFilOri = Fila_Comun
                        End If
                        MFilaMod = MDsDestino.Tables(0).NewRow
                        For I = 1 To UBound(MCampos)
                            ' Every listed field must exist on the destination. For CEN-TIE and
                            ' TIE-CEN codes it must also exist by name in the source. Otherwise
                            ' there is a warning, the flags are restored and "NO" is returned.
                            If MFilaMod.Table.Columns.IndexOf(MCampos(I)) = -1 Then
                                MsgBox("AVISO IMPORTANTE. El campo " & MCampos(I) & " no existe en el destino de los datos")
                                Usa_Conexion = MEsSql
                                Siempre_Abierta = MSiempreabierta
                                SqlServer = MTieMul
                                Conexion_Siempre_Config = MConect
                                Conecta(Genera_Cnn())
                                Conexion_Abre()
                                Return "NO"
                            End If
                            If MFilOri.Table.Columns.IndexOf(MCampos(I)) = -1 And (InStr(Codigo, "CEN-TIE") > 0 Or InStr(Codigo, "TIE-CEN") > 0) Then
                                MsgBox("AVISO IMPORTANTE. El campo " & MCampos(I) & " no existe en el origen de los datos")
                                Usa_Conexion = MEsSql
                                Siempre_Abierta = MSiempreabierta
                                SqlServer = MTieMul
                                Conexion_Siempre_Config = MConect
                                Conecta(Genera_Cnn())
                                Conexion_Abre()
                                Return "NO"
                            End If
                            If MFilaMod.Table.Columns(MCampos(I)).DataType.ToString = "System.Decimal" Or MFilaMod.Table.Columns(MCampos(I)).DataType.ToString = "System.Single" Or MFilaMod.Table.Columns(MCampos(I)).DataType.ToString = "System.Double" Then
                                MCampo = MFilOri(I - 1)
                                MEnMay = UCase(MCampo)
                                For MY1 = 1 To Len(MCampo)
                                    If Mid(MCampo, MY1, 1) = ":" Then
                                        MCampo = Mid(MCampo, 1, MY1 - 1) & "," & Replace(Mid(MCampo, MY1 + 1, 20), ":", "")
                                        Exit For
                                    End If
                                Next
                                MFilaMod(MCampos(I)) = Valor(MCampo)
                                ' This reads DOCCAR from the row being built. It only sees a value
                                ' when DOCCAR comes before IMPCAR in the field list.
                                If MCampos(I) = "IMPCAR" AndAlso (Par("PORTA") = "S" And MTxtDest = "CEN-TIE-CAR" And MFilaMod("DOCCAR") = "ANT") Then
                                    MFilaMod(MCampos(I)) = 0
                                End If
                                If InStr(MEnMay, "P.M.") > 0 Then MFilaMod(MCampos(I)) += 12
                            ElseIf MFilaMod.Table.Columns(MCampos(I)).DataType.ToString <> "System.Byte[]" Then
                                Select Case Cadena(MFilOri(I - 1))
                                    Case "#CONTADOR"
                                        MFilOri(I - 1) = MHa
                                    Case "#CONTADOR1"
                                        MFilOri(I - 1) = 1000000 + MHa
                                End Select
                                If Not Nada(MFilOri(I - 1)) Then
                                    MFilaMod(MCampos(I)) = MFilOri(I - 1)
                                End If
                            End If
                        Next
                        If Par("PORTA") = "S" And Codigo = "CEN-TIE-DAC" Then
                            MFilaMod("ALMDAC") = 0
                        End If
                        QuitarNulos(MFilaMod, True, False)
                        ' With an "FE-" condition under PORTA, CPC rows for client 9999 are marked
                        ' as sent and stamped with the TIE agent and the current user.
                        If Codigo = "CEN-TIE-CPC" And InStr(Cond, "FE-") > 0 And Par("PORTA") = "S" And M2Dest = "CPC" Then
                            If MFilaMod("CLICPC") = 9999 Then
                                MFilaMod("NRECPC") = "ENVIADO"
                                MFilaMod("AGECPC") = Par("TIE")
                                MFilaMod("EMPCPC") = Glo_Usu
                            End If
                        End If
                        ' Ha_Grabado reports whether Graba saved the row. In this branch,
                        ' ADECFGTRA actions run only after a successful save, on the default
                        ' connection.
                        Graba(M2Dest, MFilaMod, MTxtAde, "", Ha_Grabado, "", "", "", MCampNulos)
                        If Ha_Grabado Then
                            If MOkPasa Then
                                MAcciones = Cadena(MDsMod3.Tables(0).Rows(0)("ADECFGTRA"))
                            Else
                                MAcciones = ""
                            End If
                            If MAcciones <> "" Then
                                Fila_Comun = MFilaMod
                                Conecta(Genera_Cnn())
                                Procesa_Acciones(MAcciones)
                                Conecta(M2Usuar)
                                MFilaMod = Fila_Comun
                            End If
                        End If
                        ' This test reads SqlServer, which this branch set to True before the
                        ' loop.
                        If M2Dest = "ART" And Not SqlServer Then
                            Crea_Pal(MFilaMod("CODART"), MFilaMod("DESART"), "", "", "", "")
                        End If
                    Next
                End If
                Usa_Conexion = MEsSql
                Siempre_Abierta = MSiempreabierta
                SqlServer = MTieMul
                Conexion_Siempre_Config = MConect
                Conecta(Genera_Cnn())
                Conexion_Abre()
            End If
            ' An FTP destination writes M2Bata with the field list and Cond through
            ' Envia_1_Fichero, then uploads the file named M2Dest.
            If InStr(M2DestBd, "FTP|") > 0 Then
                MCampos = Get_Campos(M2DestBd)
                If MOkPasa Then
                    MFCampos = Quita_Especiales(Quita_Parentesis(Traduce_Campos(Cadena(MDsMod3.Tables(0).Rows(0)("SA3CFGTRA")))))
                Else
                    MFCampos = Quita_Especiales(Quita_Parentesis(Traduce_Campos(Cadena(MCamposDest))))
                End If
                Envia_1_Fichero(M2Bata, MFCampos, Cond, M2Dest, IdPantalla)
                Envia_1_Fichero_ftp(M2Dest, "ftp.transfer.example", "user@transfer.example", "FTP_PASSWORD", "/html/ficheros/zclientes", MEsta)
            End If
        End If
        ' The final actions run once, after every row, with the flags restored. The shared row and
        ' datasets are then released, and the status text keeps only the configuration code.
        No_Carga_Ram = MOk
        Depura_Fic = Mdep
        If Not Nada(MAccionesFinal) Then Procesa_Acciones(MAccionesFinal)
        Fila_Comun = Nothing
        MDsOrigen = Nothing
        MDsDestino = Nothing
        MDsMod3 = Nothing
        Msg1.Text = MTxtDest & " "
        Mensaje_Ayuda = ""
        iMensaje_Ayuda = 0
        Application.DoEvents()
        Rnormal()
        Return "SI"
    End Function
End Class
