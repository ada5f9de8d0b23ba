' Builds database-driven output for the form and sets its caption. Crea_Total_Servicios_Velleza
' writes one summary line into a DFP document. Crea_Documento_Word loads a header, customer,
' supplier or article row, plus any DRC lines. It then copies a template file one character at a
' time into a new file, replacing @@ field placeholders and ###-delimited formula blocks, and
' opens the result. Fila_Comun holds the loaded row while the document is generated and is set
' back to Nothing on each early return and at the end. Titulo_Pantalla picks a caption format
' through a fixed order of checks, and Me_Text_TextChanged copies the caption to a label.
Imports Prinerex.Comun_Publico
Imports Prinerex.Version7

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one line, numbered Linea, to the DFP document Doc/Tip/Num. With FijoAnt nonzero the
    ''' line is a fixed-amount "TOTAL FIJO" line. Otherwise it is a "TOTAL SERVICIOS" line whose
    ''' quantity is the summed quantity of matching lines and whose price is Comision.
    ''' </summary>
    Public Sub Crea_Total_Servicios_Velleza(Doc As String, Tip As String, Num As String, FijoAnt As Double, PorceAnt As Double, Comision As Double, Linea As Integer)
        Dim Row As DataRow
        Dim Arti As String
        ' Builds the SQL IN list for LC4ART. A commission of 0.15 also matches articles with 0 or
        ' NULL (ISNULL maps NULL to 0), while any other commission, such as 0.10, matches only
        ' "(0.10)".
        If Comision = 0.15 Then Arti = "(0,0.15)" Else Arti = "(" & Comun_Publico.Valor_Str(Comision) & ")"
        ' Sums the quantities of this document's lines whose article falls in that commission set.
        ' Earlier "TOTAL SERVICIOS" lines are left out so they are not counted again. SUM is
        ' wrapped in ISNULL, so a document with no matches yields 0 instead of NULL.
        Dim Orden As String = "SELECT ISNULL(SUM(CANDFP),0) FROM DFP INNER JOIN ART ON CODDFP = CODART " &
            "WHERE DOCDFP = '" & Replace(Doc, "'", "''") & "' AND TIPDFP = '" & Replace(Tip, "'", "''") & "' AND CDPDFP = " & Comun_Publico.Valor_Str(Valor(Num)) & " AND ISNULL(LC4ART,0) IN " & Arti & " AND DESDFP <> 'TOTAL SERVICIOS'"

        Row = Datos.New_row("DFP")
        Row("DOCDFP") = Doc
        Row("TIPDFP") = Tip
        Row("CDPDFP") = Num
        Row("LINDFP") = Linea
        Row("CODDFP") = "1"
        Row("ALMDFP") = 0
        If FijoAnt <> 0 Then
            ' A fixed amount is only written for the 0.15 commission. For any other commission the
            ' sub returns and the prepared row is never saved.
            If Not Comision = 0.15 Then Exit Sub
            Row("DESDFP") = "TOTAL FIJO"
            Row("CANDFP") = 1
            Row("PREDFP") = FijoAnt
            Row("DT1DFP") = 0
        Else
            Row("DESDFP") = "TOTAL SERVICIOS"
            ' The sum query only runs on this branch, so the fixed-amount path makes no extra
            ' database call.
            Row("CANDFP") = Datos.Sel(Orden).Tables(0).Rows(0)(0)
            Row("PREDFP") = Comision
            ' The discount is the complement of PorceAnt. For example, PorceAnt 30 gives DT1DFP
            ' 70, applied to price Comision times the summed quantity.
            Row("DT1DFP") = 100 - (PorceAnt)
        End If
        ' The line total is computed from the already filled row, so every field it reads must be
        ' set before this call.
        Row("TOTDFP") = Total_Linea(Row, "DFP", 2)
        Call QuitarNulos(Row)
        Call Datos.Graba("DFP", Row)

    End Sub

    ''' <summary>
    ''' Toggles read-only on the main list textbox and on one list textbox per grid. Enable True
    ''' makes them editable. Screens whose name starts with "U-BALPC" are left untouched.
    ''' </summary>
    Private Sub LisCtr_Enable(Enable As Boolean)
        If Mid(Pantalla, 1, 7) = "U-BALPC" Then Exit Sub
        If Hay_Lista Then Texto("LISCTR").ReadOnly = Not Enable
        For I As Short = 1 To Tot_Grids
            ' Grids are addressed 1 to Tot_Grids, and each one has a textbox named "LISCTR_"
            ' followed by the grid's Nombre.
            Texto("LISCTR_" & Grid(I).Nombre).ReadOnly = Not Enable
        Next
    End Sub

    ''' <summary>
    ''' Generates a document either for a DRC-lined record, when Doc, Tip and Num are all given, or
    ''' for a customer ("CLI"), supplier ("PRO") or article ("ART") chosen by Cop_Art. If the target
    ''' file already exists it is opened instead of being regenerated.
    ''' </summary>
    Private Sub Crea_Documento_Word(Doc As String, Tip As String, Num As String, CliProArt As String, Documento As String, Cop_Art As String)
        Dim Path As String
        Dim Linea As Integer
        Dim Car As Char
        Dim Primera As String = ""
        Dim Nom_Fichero As String
        Dim Path_Mes As String = ""
        Dim Ord As String
        Dim Nom_Plantilla As String
        Path = Comun_Publico.Glo_Path
        Dim Dir_Envio As String = Comun_Publico.Par("DIRDOC")
        If Not Nada(Dir_Envio) Then
            If Mid(Dir_Envio, Len(Dir_Envio), 1) <> "\" Then Dir_Envio = Dir_Envio & "\"
            ' When the DIRDOC parameter is set, the Glo_PathSinEmp part of the base path is
            ' swapped for it, with a trailing backslash ensured. All output folders and relative
            ' templates then live under that directory.
            Path = Replace(Path, Glo_PathSinEmp, Dir_Envio)
        End If

        Dim TipPla As String = "E"
        Dim Datos_Cliente As DataSet = Nothing
        Dim Datos_Linea As DataSet
        Dim Datos_Plantilla As Boolean = True
        Dim Puntero As Integer = -1
        If Doc <> "" And Tip <> "" And Num <> "" Then
            Ord = "SELECT * FROM DRC WHERE DOCDRC = '" & Replace(Doc, "'", "''") & "' AND TIPDRC = '" & Replace(Tip, "'", "''") & "' AND CDCDRC = " & Comun_Publico.Valor_Str(Valor(Num)) & " ORDER BY LINDRC"
            Datos_Linea = Datos.Sel(Ord)
            ' Datos_Plantilla False means real lines exist, so line placeholders are filled from
            ' them. While it stays True, line placeholders print blank.
            If Datos_Linea.Tables(0).Rows.Count > 0 Then Datos_Plantilla = False
            Ord = "SELECT CRC.*,CLI.*,FPA.DESFPA,AGE.NOMAGE,CLP.PERCLP, CLP.TE1CLP, CLP.EMACLP, DIE.* FROM (((CRC LEFT JOIN CLP ON CRC.CLICRC = CLP.CLICLP AND CRC.CLPCRC = CLP.CODCLP) LEFT JOIN CLI ON CRC.CLICRC = CLI.CODCLI) LEFT JOIN FPA ON CRC.FPACRC = FPA.CODFPA) LEFT JOIN AGE ON CRC.AGECRC = AGE.CODAGE INNER JOIN DIE ON CLICRC = CLIDIE AND DIECRC = CODDIE WHERE DOCCRC = '" & Replace(Doc, "'", "''") & "' AND TIPCRC = '" & Replace(Tip, "'", "''") & "' AND NUMCRC = " & Comun_Publico.Valor_Str(Valor(Num))
            Datos_Cliente = Datos.Sel(Ord)
            If Datos_Cliente.Tables(0).Rows.Count = 0 Then MsgBox("Presupuesto / Cliente / Forma de pago o Agente no encontrados") : Fila_Comun = Nothing : Exit Sub
            Fila_Comun = Datos_Cliente.Tables(0).Rows(0)
            ' CliProArt is replaced by the record's customer code, which names the output folder
            ' further down.
            CliProArt = Datos_Cliente.Tables(0).Rows(0)("CLICRC")
            If Nada(CliProArt, True) Then Fila_Comun = Nothing : Exit Sub
        Else
            ' Fetches DRC with a filter meant to match nothing, so Datos_Linea still has the DRC
            ' columns for the placeholder lookups.
            Ord = "SELECT * FROM DRC WHERE DOCDRC = '__'"
            Datos_Linea = Datos.Sel(Ord)
            Select Case Cop_Art
                Case "CLI"
                    If Nada(CliProArt, True) Then Fila_Comun = Nothing : Exit Sub
                    ' The folder is "C" followed by the code padded to seven digits. Customer 42
                    ' gives Path & "C0000042", and suppliers use "P" the same way.
                    Path_Mes = Path & "C" & Format(Valor(CliProArt), "0000000")
                    Ord = "SELECT * FROM CLI WHERE CODCLI = " & Comun_Publico.Valor_Str(Valor(CliProArt))
                    Datos_Cliente = Datos.Sel(Ord)
                    If Datos_Cliente.Tables(0).Rows.Count = 0 Then MsgBox("Cliente no encontrado") : Fila_Comun = Nothing : Exit Sub
                    Fila_Comun = Datos_Cliente.Tables(0).Rows(0)
                Case "PRO"
                    TipPla = "R"
                    If Nada(CliProArt, True) Then Fila_Comun = Nothing : Exit Sub
                    Path_Mes = Path & "P" & Format(Valor(CliProArt), "0000000")
                    Ord = "SELECT * FROM PRO WHERE CODPRO = " & Comun_Publico.Valor_Str(Valor(CliProArt))
                    Datos_Cliente = Datos.Sel(Ord)
                    If Datos_Cliente.Tables(0).Rows.Count = 0 Then MsgBox("Proveedor no encontrado") : Fila_Comun = Nothing : Exit Sub
                    Fila_Comun = Datos_Cliente.Tables(0).Rows(0)
                Case "ART"
                    ' Article codes are text, so they are checked and quoted as strings and used
                    ' unpadded in the folder name.
                    If Nada(CliProArt) Then Fila_Comun = Nothing : Exit Sub
                    Path_Mes = Path & "A" & CliProArt
                    Ord = "SELECT * FROM ART WHERE CODART = '" & Replace(CliProArt, "'", "''") & "'"
                    Datos_Cliente = Datos.Sel(Ord)
                    If Datos_Cliente.Tables(0).Rows.Count = 0 Then MsgBox("Artículo no encontrado") : Fila_Comun = Nothing : Exit Sub
                    Fila_Comun = Datos_Cliente.Tables(0).Rows(0)
            End Select
        End If
        If Datos_Cliente.Tables(0).Rows.Count > 0 Then
            QuitarNulos(Datos_Cliente.Tables(0).Rows(0))
            ' Only "E" templates of a quote (whose query brings its contact and shipping address) take
            ' the contact's person, phone and email over the customer's when they are set, and the
            ' shipping address over the customer address when street or town differs.
            If TipPla = "E" And Doc <> "" Then
                If Not Nada(Datos_Cliente.Tables(0).Rows(0)("PERCLP")) Then Datos_Cliente.Tables(0).Rows(0)("PERCLI") = Datos_Cliente.Tables(0).Rows(0)("PERCLP")
                If Not Nada(Datos_Cliente.Tables(0).Rows(0)("TE1CLP")) Then Datos_Cliente.Tables(0).Rows(0)("TELCLI") = Datos_Cliente.Tables(0).Rows(0)("TE1CLP")
                If Not Nada(Datos_Cliente.Tables(0).Rows(0)("EMACLP")) Then Datos_Cliente.Tables(0).Rows(0)("EMACLI") = Datos_Cliente.Tables(0).Rows(0)("EMACLP")
                'Coge dirección de envío
                If Datos_Cliente.Tables(0).Rows(0)("DIRCLI") <> Datos_Cliente.Tables(0).Rows(0)("DIEDIE") Or Datos_Cliente.Tables(0).Rows(0)("POBCLI") <> Datos_Cliente.Tables(0).Rows(0)("POEDIE") Then
                    Datos_Cliente.Tables(0).Rows(0)("DIRCLI") = Datos_Cliente.Tables(0).Rows(0)("DIEDIE")
                    Datos_Cliente.Tables(0).Rows(0)("POBCLI") = Datos_Cliente.Tables(0).Rows(0)("POEDIE")
                    Datos_Cliente.Tables(0).Rows(0)("PROCLI") = Datos_Cliente.Tables(0).Rows(0)("PREDIE")
                End If
            End If
        End If
        If Doc <> "" And Tip <> "" And Num <> "" Then
            Path_Mes = Path & "C" & Format(Valor(CliProArt), "0000000")
            ' Record documents are named after the number. For example, Num 123 gives
            ' "CRC0000123.DOC" inside the customer folder.
            Nom_Fichero = Path_Mes & "\" & "CRC" & Format(Valor(Num), "0000000") & ".DOC"
        Else
            Ord = InputBox("Indique nombre del documento", "Nombre abreviado", "")
            ' The user's short name has spaces turned into underscores and a leading dash. "carta
            ' cliente" becomes "-carta_cliente", and an empty answer adds nothing.
            If Not Nada(Ord) Then Ord = Replace(Ord, " ", "_") : Ord = "-" & Ord
            If Cop_Art = "ART" Then
                Nom_Fichero = Path_Mes & "\" & CliProArt & Ord & ".DOC"
            Else
                Nom_Fichero = Path_Mes & "\" & "DOC" & formato(Today, "yyyymmdd") & Ord & ".DOC"
            End If
        End If

        If InStr(Nom_Fichero, "/") > 0 Then
            MsgBox("Carácteres no permitidos en " & Nom_Fichero) : Fila_Comun = Nothing : Exit Sub
        End If
        If Not Existe_dir(Path_Mes, False) Then MkDir(Path_Mes)
        ' An existing file is opened as it is, so a generated document is never overwritten by a
        ' later run.
        If Existe_fic(Nom_Fichero, False) Then
            Call Abre_Fichero(Nom_Fichero) : Fila_Comun = Nothing : Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor
        ' A Documento that contains ":\" is taken as an absolute template path. Any other value is
        ' looked up under Path.
        If InStr(Documento, ":\") > 0 Then
            Nom_Plantilla = Documento
        Else
            Nom_Plantilla = Path & Documento
        End If

        If Not Existe_fic(Nom_Plantilla) Then
            ' A template missing under Path is first copied there from the fallback folder on
            ' AppDrive. Only when that copy source is also missing does the user get the message.
            If Not Existe_fic(AppDrive & "\WSOFYS-7\" & Documento) Then
                MsgBox("Debe crear con el Word un documento patrón " & Nom_Plantilla & ". Pulse en Ayuda para más información.") : Fila_Comun = Nothing : Exit Sub
            Else
                FileCopy(AppDrive & "\WSOFYS-7\" & Documento, Nom_Plantilla)
            End If
        End If

        Try
        ' Fixed file numbers 1 and 2 are the template and the output. The Finally block closes
        ' both even if the copy loop throws.
        FileOpen(1, Nom_Plantilla, OpenMode.Binary, OpenAccess.Read)
        FileOpen(2, Nom_Fichero, OpenMode.Binary, OpenAccess.Write)
        While Not EOF(1)
            FileGet(1, Car)
            ' An "@" not followed by another "@" is copied through: one "@" is written below, and
            ' the following character by the final FilePut.
            If Car = "@" Then
                FileGet(1, Car)
                If Car = "@" Then
                    Primera = ""
                    ' The six characters after "@@" are the column name. Linea starts at 8, the
                    ' width of "@@" plus the name, and grows by one per trailing underscore. For
                    ' example, "@@NOMCLI___" gives 11, and that width is passed to formato with
                    ' the value.
                    For I As Integer = 1 To 6
                        FileGet(1, Car)
                        Primera &= Car
                    Next
                    Linea = 8
                    ' Columns are looked up first in the header or customer row, and then in the
                    ' lines table when real lines exist.
                    If Datos_Cliente.Tables(0).Columns.IndexOf(Primera) = -1 Then
                        ' This branch is entered when lines are unavailable or exhausted, or when
                        ' the column belongs to neither table.
                        If Not (Datos_Plantilla = False And Datos_Linea.Tables(0).Columns.IndexOf(Primera) <> -1) Then
                            If Datos_Plantilla Then
                                FileGet(1, Car)
                                If Car = "_" Then
                                    While Car = "_"
                                        FileGet(1, Car)
                                        Linea += 1
                                    End While
                                    FilePut(2, formato("", "", Linea))
                                    FilePut(2, Car)
                                    Continue While
                                Else
                                    FilePut(2, formato("", "", Linea))
                                    FilePut(2, Car)
                                    Continue While
                                End If
                            Else

                                ' With real lines present but the column known to neither table,
                                ' the placeholder is written back unchanged, and any underscores
                                ' after it are copied as ordinary characters.
                                FilePut(2, "@")
                                FilePut(2, "@")
                                For I As Integer = 1 To 6
                                    FilePut(2, Mid(Primera, I, 1))
                                Next
                                Continue While
                            End If
                        Else
                            ' This loop is only reached with real lines and a DRC column, so the
                            ' blank-output check is skipped on the first pass.
                            Do
                                If Datos_Plantilla Then
                                    FileGet(1, Car)
                                    If Car = "_" Then
                                        While Car = "_"
                                            FileGet(1, Car)
                                            Linea += 1
                                        End While
                                        FilePut(2, formato("", "", Linea))
                                        FilePut(2, Car)
                                        Continue While
                                    Else
                                        FilePut(2, formato("", "", Linea))
                                        FilePut(2, Car)
                                        Continue While
                                    End If
                                End If

                                ' Each @@CODDRC advances Puntero to the next line, and other line
                                ' fields use the current line, so templates must place @@CODDRC
                                ' first in each line. With 2 lines and three CODDRC entries, the
                                ' third entry resets Puntero and sets Datos_Plantilla. The loop
                                ' then repeats and prints blanks, as does every later line field.
                                If Primera = "CODDRC" Then
                                    Puntero += 1
                                    If Puntero <= Datos_Linea.Tables(0).Rows.Count - 1 Then Exit Do
                                    Puntero = -1 : Datos_Plantilla = True
                                Else
                                    Exit Do
                                End If
                            Loop
                            FileGet(1, Car)
                            If Car = "_" Then
                                While Car = "_"
                                    FileGet(1, Car)
                                    Linea += 1
                                End While
                                ' The "!D-" prefixed name and the current line row go to
                                ' Traduce_Campos_Row. The character that ended the underscores is
                                ' written after the value.
                                FilePut(2, formato(Traduce_Campos_Row("!D-" & Primera, Datos_Linea.Tables(0).Rows(Puntero)), "", Linea))
                                FilePut(2, Car)
                                Continue While
                            Else
                                FilePut(2, formato(Traduce_Campos_Row("!D-" & Primera, Datos_Linea.Tables(0).Rows(Puntero)), "", Linea))
                                FilePut(2, Car)
                                Continue While
                            End If
                        End If
                    Else
                        FileGet(1, Car)
                        If Car = "_" Then
                            While Car = "_"
                                FileGet(1, Car)
                                Linea += 1
                            End While
                            ' Header and customer fields always read the single loaded row.
                            FilePut(2, formato(Traduce_Campos_Row("!D-" & Primera, Datos_Cliente.Tables(0).Rows(0)), "", Linea))
                            FilePut(2, Car)
                            Continue While
                        Else
                            FilePut(2, formato(Traduce_Campos_Row("!D-" & Primera, Datos_Cliente.Tables(0).Rows(0)), "", Linea))
                            FilePut(2, Car)
                            Continue While
                        End If
                    End If
                Else
                    FilePut(2, "@")
                End If
            ElseIf Car = "#" Then
                ' "###" followed by "!" or "F" opens a formula block that runs to the next "###".
                ' Any other "#" run is copied through as it stood, with the deciding character
                ' written by the final FilePut.
                FileGet(1, Car)
                If Car = "#" Then
                    FileGet(1, Car)
                    If Car = "#" Then
                        FileGet(1, Car)
                        If Car = "!" Or Car = "F" Then
                            ' Three spaces stand in for the opening "###", and three more for the
                            ' closing one below.
                            FilePut(2, "   ")
                            Primera = Car
                            Dim endformu As Boolean = False
                            ' Linea counts the formula characters read, including the leading "!"
                            ' or "F". A "#x" pair adds 2 and "##x" adds 3. For example,
                            ' "###!ABC###" gives Primera "!ABC" and Linea 4.
                            Linea = 1
                            While Not endformu
                                FileGet(1, Car)
                                If Car = "#" Then
                                    FileGet(1, Car)
                                    If Car = "#" Then
                                        FileGet(1, Car)
                                        If Car = "#" Then
                                            endformu = True
                                        Else
                                            Linea += 3
                                            Primera &= "##" & Car
                                        End If
                                    Else
                                        Linea += 2
                                        Primera &= "#" & Car
                                    End If
                                Else
                                    Linea += 1
                                    Primera &= Car
                                End If
                            End While
                            ' The collected text is handed to Procesa_Funcion, and its result is
                            ' written at the formula's width.
                            Ord = Procesa_Funcion(Primera)

                            FilePut(2, formato(Ord, "", Linea))
                            FilePut(2, "   ")
                            Continue While
                        Else
                            FilePut(2, "#")
                            FilePut(2, "#")
                            FilePut(2, "#")
                        End If
                    Else
                        FilePut(2, "#")
                        FilePut(2, "#")
                    End If
                Else
                    FilePut(2, "#")
                End If
            End If
            ' Every character not consumed by a placeholder branch, which continues the loop
            ' itself, reaches the output here.
            FilePut(2, Car)
        End While
        Finally
        FileClose(1)
        FileClose(2)
        End Try

        ' The finished file is opened, the shared row is released, and the normal cursor is
        ' restored.
        Call Abre_Fichero(Nom_Fichero)
        Fila_Comun = Nothing
        Cursor.Current = Cursors.Arrow
    End Sub
    Private Sub Me_Text_TextChanged(sender As Object, e As System.EventArgs)
        ' The form caption is mirrored into LblMenBraletro1 only when Version11 holds for EstFrm.
        If Version11(EstFrm) Then Me.LblMenBraletro1.Text = Me.Text
    End Sub
    ''' <summary>
    ''' Sets the caption from Accion, and the first matching case wins. That order runs: task users,
    ''' then Invidente, then M-TPV screens with a company value, then Version11 warnings, then demo
    ''' mode, then development flags, then the Empresa check, then the default.
    ''' </summary>
    Public Sub Titulo_Pantalla(ByVal Accion As String)
        If Mid(Comun_Publico.Glo_Usu, 1, 6) = "TAREAS" Then
            ' Task users also see task counters. Commas in the formatted hour become colons, so a
            ' value formatted as "10,45" shows as "10:45".
            Me.Text = "(" & Glo_Catalogo & " - " & Glo_Usu & ") > Tareas " & Format(Num_Tareas, "000") & "   Última : " & Ultima_Tarea & "   " & Ultima_Fecha_Tarea & " - " & Replace(formato(Ultima_Hora_Tarea, "00.00"), ",", ":") & "   Prinerex" & Accion
            Me.Msg2.Text = "  Próxima Tarea   " & Proxima_Tarea & "  en  " & Replace(formato(Minutos_Faltan_Tarea, "00.00"), ",", ":") & "  " & Format(Now.Second, "00") & "(act)"
        ElseIf Comun_Publico.Invidente Then
            Me.Text = TitFrm & " " & Accion
        Else
            If Mid(Pantalla, 1, 5) = "M-TPV" And TextoText("EMP" & Fic) <> "" Then
                If Glo_ModoDemostracion Then
                    Me.Text = "(Demostración - " & TextoText("EMP" & Fic) & ") >  - " & Accion
                Else
                    Me.Text = "(" & Glo_Catalogo & " - " & TextoText("EMP" & Fic) & ") >  - " & Accion
                End If
            ElseIf Version11(EstFrm) And InStr(Accion, "<< AVISO >>") > 0 Then
                Me.Text = TitFrm & " - " & Accion
            Else
                ' Demo mode returns right after setting its caption, so the development and
                ' Empresa variants below never apply to it.
                If Glo_ModoDemostracion Then Me.Text = TitFrm & " - " & Accion & " (" & "Demostración " & ")" : Exit Sub

                If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                    Me.Text = TitFrm & " - " & Accion & " (" & Glo_Catalogo & " [" & Glo_Dns & "] " & "- " & Glo_Usu & ")"
                Else
                    ' When Empresa returns True for the code it checks, the user name is put in
                    ' braces at the front of the caption instead of at the end.
                    If Empresa("LORDATEC") Then
                        Me.Text = "{" & Glo_Usu & "} " & TitFrm & " - " & Accion & " (" & Glo_Catalogo & ")"
                    Else
                        Me.Text = TitFrm & " - " & Accion & " (" & Glo_Catalogo & " - " & Glo_Usu & ")"
                    End If
                End If
            End If
        End If
    End Sub
End Class
