' AddGrids builds every data grid of the current screen from the list-definition rows in
' Comun_Publico.DsLIS whose FRMLIS equals Pantalla, taken in TABLIS then ORDLIS order. For each
' row it sets the grid's bounds and colours, builds a DataGridTableStyle with one text column per
' field of SELLIS, copies the SQL pieces (select list, source, order, connection, insert and
' delete settings) onto the grid object, picks its font, and places it on a tab page or on the
' form. A second pass over grids 1 to Tot_Grids sets Grid_Editable and Grid_Borrable, and checks
' that every editable list selects all columns of its table in Clv. A last pass warns about texts
' in MTxt that are tied to an editable list but absent from its select. A failed Grid_Config_Ok or
' a missing editable column sets Saliendo, closes the form and returns at once, so later rows and
' passes are skipped.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Gma.QrCodeNet.Encoding
Imports Microsoft.PointOfService
Imports MailKit.Security
Imports MimeKit
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO.Path
Imports System.Runtime.InteropServices

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    Private Sub AddGrids()

#Region "Declaraciones"
        ' Variables auxiliares
        Dim xi As Short
        Dim dr As DataRow
        Dim d As Short
        Dim a As Short
        Dim w() As String
        Dim ia As Short
        Dim prefe() As String
        Dim t() As String
        Dim Campo_Lis As String
        Dim FicSel As String
        Dim bI As Boolean
        Dim Pos_In As Short
        ' Sorting by TABLIS then ORDLIS matters for Grid_Tab below: only the first list placed on
        ' each tab page is recorded there.
        Dim RD2() As DataRow = Comun_Publico.DsLIS.Tables(0).Select("FRMLIS = '" & Pantalla & "'", "TABLIS,ORDLIS")
        Dim util As Short
        Dim qq As Int16
        Dim ssql1 As String
        Dim s2 As Int16
        Dim TOA() As String
        Dim OldNamLis, NamLis, Orden As String
        Dim v As Short
#End Region

        ' An empty selection gives UBound -1, so the loop body never runs and only the later
        ' passes execute.
        For xi = 0 To UBound(RD2)
            dr = RD2(xi)

            ' Color , tipo y tamaño de la letra del Grid
            Dim NuevoStyle As FontStyle = System.Drawing.FontStyle.Regular

            ' Filas de las Grids
            ' DataGrid
            Grid(Gi(CType(dr("NOMLIS"), String))).TabStop = False
            ' Name is copied from Nombre, so the WinForms control name and the grid's own name
            ' both hold the NOMLIS text.
            Grid(Gi(CType(dr("NOMLIS"), String))).Nombre = CType(dr("NOMLIS"), String)
            Grid(Gi(CType(dr("NOMLIS"), String))).Name = Grid(Gi(CType(dr("NOMLIS"), String))).Nombre

            'Digital Twin Screen Location
            Grid(Gi(CType(dr("NOMLIS"), String))).Location = New System.Drawing.Point(Resolu(CStr(dr("POXLIS")), "X", PantaOriginalX, PantaOriginalY, "GRIDLOCATION"), Resolu(CStr(dr("POYLIS")), "Y", PantaOriginalX, PantaOriginalY, "GRIDLOCATION"))

            'Digital Twin Screen size
            Grid(Gi(CType(dr("NOMLIS"), String))).Size = New System.Drawing.Size(Resolu(CStr(dr("TAXLIS")), "X", PantaOriginalX, PantaOriginalY, "GRIDSIZE"), Resolu(CStr(dr("TAYLIS")), "Y", PantaOriginalX, PantaOriginalY, "GRIDSIZE"))

            ' Grids are display only; editing goes through the flags set in the second pass, not
            ' through direct cell input.
            Grid(Gi(CType(dr("NOMLIS"), String))).ReadOnly = True


            ' Creamos un estilo Table
            Dim Columnas As New DataGridTableStyle

            ' A DataGridTableStyle applies only to a DataTable whose name equals MappingName, so
            ' "Table" is kept unless FICLIS names a table that is not in Clv and is neither empty
            ' nor "XXX".
            Columnas.MappingName = "Table"

            If Cadena(dr("FICLIS")) <> "" And Cadena(dr("FICLIS")) <> "XXX" And Clv.Tables.IndexOf(Cadena(dr("FICLIS"))) = -1 Then
                Columnas.MappingName = Cadena(dr("FICLIS"))
            End If

            ' d indexes the field arrays w, t and prefe; it is reset per list and incremented
            ' before use, so it steps in lockstep with ia starting at 1.
            d = 0

            ' Fixed row heights of 100, 75 and 50 are used only for the CPC, DPC and DPCPREP lists
            ' of the two label screens.
            If (Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2") And dr("NOMLIS") = "CPC" Then
                Columnas.PreferredRowHeight = 100
            End If
            If (Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2") And dr("NOMLIS") = "DPC" Then
                Columnas.PreferredRowHeight = 75
            End If
            If (Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2") And dr("NOMLIS") = "DPCPREP" Then
                Columnas.PreferredRowHeight = 50
            End If


            ' Cargamos los nombres de columna

            If InStr(dr("NSELIS"), "!") > 0 Then
                ' The translated header list is written back into the shared DataRow, so later
                ' readers of DsLIS see the translated NSELIS.
                dr("NSELIS") = Traduce_Campos(dr("NSELIS"), False)
            End If
            ' w holds column titles, t column widths and prefe the SELECT expressions, all split
            ' into fields by Get_Campos and read from index 1.
            w = Get_Campos(Quita_Parentesis(Quita_Intros(dr("NSELIS"))))
            t = Get_Campos(Quita_Parentesis(Quita_Intros(dr("TSELIS"))))
            prefe = Get_Campos(Quita_Parentesis(Quita_Intros(dr("SELLIS"))))

            ' A count mismatch only warns; the column loop still runs over prefe, and the d <=
            ' UBound checks keep w and t from being read out of range.
            If UBound(w) <> UBound(t) Or UBound(w) <> UBound(prefe) Then
                MsgBox("AVISO: Definición incorrecta de la lista " & dr("NOMLIS") & ". El número de campos de SELLIS(" & UBound(prefe) & "),NSELIS(" & UBound(w) & "),TSELIS(" & UBound(t) & ") debe ser igual.", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, Nothing)
            End If

            ' One FormattableTextBoxColumn is created per SELECT expression and added to Columnas
            ' in order.
            For ia = 1 To UBound(prefe)
                ' Nombres de los Títulos de las columnas

                Dim myDataGridTextBoxColumn = New FormattableTextBoxColumn()

                myDataGridTextBoxColumn.NombreGrid = CStr(dr("NOMLIS"))

                ' Campo del select. 
                ' The original name
                Campo_Lis = ""
                d = CShort(d + 1)
                If d <= UBound(w) Then
                    Campo_Lis = w(d)
                    ' A width of zero in TSELIS blanks the header text for that column.
                    If d <= UBound(t) AndAlso Valor(t(d)) = 0 Then Campo_Lis = ""
                Else
                    Campo_Lis = ""
                End If
                ' Without an alias the mapping name is the whole expression minus any DISTINCT
                ' keyword.
                myDataGridTextBoxColumn.MappingName = Trim(Replace(prefe(d), "DISTINCT", ""))

                ' InStr is 1-based and returns 0 when " AS " is absent; the spaces around AS are
                ' part of the search.
                a = CShort(InStr(prefe(d), " AS "))
                ' Si tiene AS entonces cogemos el nombre del campo a partir del AS

                ' Ej: CFGANA-LCF FP_LCF_AD, hay que buscar FP_LCF_AD


                If a > 0 Then
                    ' At most 20 characters after " AS " are taken. Example: "A.PRECIO AS
                    ' PRECIO_N2" gives "PRECIO_N2".
                    myDataGridTextBoxColumn.MappingName = Trim(Mid(prefe(d), a + 4, 20))
                    ' Keep the field after the last AS
                    ' In this case CPC as DPC as VARCHAR.30

                    Do While (InStr(myDataGridTextBoxColumn.MappingName, " AS ")) > 0
                        ' Each pass moves a to the next " AS " of the expression. Example: "CPC AS
                        ' DPC AS VARCHAR.30" first gives "DPC AS VARCHAR.30", then "VARCHAR.30".
                        a = CShort(InStr(a + 1, prefe(d), " AS "))
                        myDataGridTextBoxColumn.MappingName = Trim(Mid(prefe(d), a + 4, 20))
                    Loop
                End If

                ' When the alias left is a type name, a keeps moving through any later " AS "
                ' occurrences and the text after each becomes the mapping, stopping when no
                ' further one is found.
                If InStr(myDataGridTextBoxColumn.MappingName, "VARCHAR") > 0 Or InStr(myDataGridTextBoxColumn.MappingName, "INTEGER") > 0 Then
                    Do While (InStr(a, prefe(d), " AS ")) > 0

                        a = CShort(InStr(a + 1, prefe(d), " AS "))
                        If a = 0 Then Exit Do
                        myDataGridTextBoxColumn.MappingName = Trim(Mid(prefe(d), a + 4, 20))
                    Loop
                End If

                ' Formato de columna

                Dim TipMap As String
                TipMap = ""
                Dim est As String
                est = ""


                ' Type & Format from TEXT related to column
                If Existe_Texto(myDataGridTextBoxColumn.MappingName) Then
                    ' A text definition with the same name as the column overrides the type and
                    ' format that would otherwise come from the name suffix.
                    TipMap = Texto(myDataGridTextBoxColumn.MappingName).Tip
                    est = Texto(myDataGridTextBoxColumn.MappingName).Formato
                Else

                    ' This is the normally case
                    If a > 0 And (InStr(myDataGridTextBoxColumn.MappingName, "_")) > 0 Then
                        ' The character before the last is the TYPE
                        TipMap = Mid((myDataGridTextBoxColumn.MappingName), Len((myDataGridTextBoxColumn.MappingName)) - 1, 1)

                        ' the Last Character is tha FORMAT

                        est = Mid((myDataGridTextBoxColumn.MappingName), Len((myDataGridTextBoxColumn.MappingName)), 1)
                        ' Ready the Name of the Column
                        a = CShort(InStrRev(myDataGridTextBoxColumn.MappingName, "_"))
                        ' The name is cut at the last underscore from position 3 on. Example:
                        ' PRECIO_N2 gives type N, format 2 and mapping name PRECIO.
                        If a >= 3 Then myDataGridTextBoxColumn.MappingName = Trim(Mid(myDataGridTextBoxColumn.MappingName, 1, a - 1))
                    End If
                End If

                ' Si el tipo es N justificamos a la derecha
                If TipMap = "N" Or InStr(myDataGridTextBoxColumn.MappingName, "_AD") > 0 Then
                    ' "_AD" is tested on the final mapping name, so it matches only names that
                    ' were not trimmed. Example: "CFGANA-LCF FP_LCF_AD" has no " AS ", keeps its
                    ' full name and is right aligned.
                    myDataGridTextBoxColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Right
                End If

                ' En algunas ocasiones es bueno sacarlo aqui y poder mostrarlo luego
                '   La idea es formatearlo en Windows/IDIOMA segun MASTER-HELP de cada columna
                If est >= "1" And est <= "9" Or est = "A" Or est = "D" Or est = "K" Or est = "N" Or est = "C" Or est = "T" Or est = "U" Then
                    ' T and U are turned into the numeric formats 3 and 1 before Formato_Numero
                    ' builds the format string.
                    If est = "T" Then est = "3"
                    If est = "U" Then est = "1"
                    myDataGridTextBoxColumn.Format = Formato_Numero(est)
                End If


                ' Traducción del título de la columna
                If Glo_Idioma Then
                    ' Headers are translated only when Glo_Idioma is set; the text from NSELIS is
                    ' used as it stands otherwise.
                    Campo_Lis = Idioma(Campo_Lis)
                End If

                ' On M-ART with an INICIO-PANT-COSTES entry in DsCFGPRE, the COSTE column loses
                ' its header and its width text becomes "0". ia equals d here, so the width step
                ' below reads that "0".
                If UBound(Comun_Publico.DsCFGPRE.Tables(0).Select("CLACFGPRE='INICIO-PANT-COSTES'")) <> -1 AndAlso (Pantalla = "M-ART" AndAlso ia <= UBound(w) AndAlso w(ia) = "COSTE") Then
                    ' Hay que esconder el coste
                    t(ia) = 0
                    Campo_Lis = ""
                End If


                ' Cabeza de la columana
                myDataGridTextBoxColumn.HeaderText = Campo_Lis

                ' Tamaño de la columna
                If d <= UBound(t) Then
                    ' Resolu scales the configured width. When TSELIS has fewer fields than
                    ' SELLIS, a base width of 50 is scaled instead.
                    myDataGridTextBoxColumn.Width = Val(Resolu(t(d), "X", PantaOriginalX, PantaOriginalY, "GRIDCOLSIZE"))
                Else
                    myDataGridTextBoxColumn.Width = Resolu(CStr(50), "X", PantaOriginalX, PantaOriginalY, "GRIDCOLSIZE")
                End If

                ' Add the Col to the Table
                Columnas.GridColumnStyles.Add(myDataGridTextBoxColumn)

            Next ia

            ' Colores
            If Not Nada(dr("COLLIS"), False) Then
                ' COLLIS colours the row text, header text and caption text. The extra arguments
                ' identify the list and screen to MiColor.
                Columnas.ForeColor = MiColor(CStr(dr("COLLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
                Columnas.HeaderForeColor = MiColor(CStr(dr("COLLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionForeColor = MiColor(CStr(dr("COLLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
            End If

            If Not Nada(dr("COFLIS"), False) Then
                ' On PDA the row and header backgrounds are forced to white, but the caption still
                ' takes the COFLIS colour.
                If Glo_Pda Then
                    Columnas.BackColor = Color.White
                    Columnas.HeaderBackColor = Color.White
                Else
                    Columnas.BackColor = MiColor(CStr(dr("COFLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
                    Columnas.HeaderBackColor = MiColor(CStr(dr("COFLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
                End If
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionBackColor = MiColor(CStr(dr("COFLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)

            End If
            If Version11(EstFrm) Then
                ' With Version11 the caption is fixed to colour "801" with white text. This is
                ' repeated after the header blocks because they can overwrite the caption colours.
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionBackColor = MiColor("801", "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionForeColor = Color.White
            End If

            ' CLTLIS, when present, takes precedence over COLLIS for header and caption text and
            ' is resolved without list or screen context.
            If Not Nada(dr("CLTLIS"), False) Then
                Columnas.HeaderForeColor = MiColor(CStr(dr("CLTLIS")), "", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionForeColor = MiColor(CStr(dr("CLTLIS")), "", "")
            ElseIf Not Nada(dr("COLLIS"), False) Then

                Columnas.HeaderForeColor = MiColor(CStr(dr("COLLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionForeColor = MiColor(CStr(dr("COLLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
            End If

            ' CFTLIS likewise takes precedence over COFLIS for header and caption backgrounds,
            ' again with white headers on PDA.
            If Not Nada(dr("CFTLIS"), False) Then
                If Glo_Pda Then
                    Columnas.HeaderBackColor = System.Drawing.Color.White
                Else
                    Columnas.HeaderBackColor = MiColor(CStr(dr("CFTLIS")), "", "")
                End If
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionBackColor = MiColor(CStr(dr("CFTLIS")), "", "")
            ElseIf Not Nada(dr("COFLIS"), False) Then
                If Glo_Pda Then
                    Columnas.HeaderBackColor = System.Drawing.Color.White
                Else

                    Columnas.HeaderBackColor = MiColor(CStr(dr("COFLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
                End If
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionBackColor = MiColor(CStr(dr("COFLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
            End If
            If Version11(EstFrm) Then
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionBackColor = MiColor("801", "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
                Grid(Gi(CType(dr("NOMLIS"), String))).CaptionForeColor = Color.White
            End If


            If Not Nada(dr("CSLLIS"), False) Then
                ' Selection colours from CSLLIS and CSFLIS are set on Columnas here, before the
                ' style is added to the grid.
                Columnas.SelectionForeColor = MiColor(CStr(dr("CSLLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)
            End If
            If Not Nada(dr("CSFLIS"), False) Then
                Columnas.SelectionBackColor = MiColor(CStr(dr("CSFLIS")), "LISTA " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre, Pantalla)

            End If
            ' Column-click sorting is turned off for these screens. Only the ADMIN user gets it
            ' back, and only on U-ETI-DPC.
            If Pantalla = "U-ETI-DPC" Or Pantalla = "U-CHO-T" Or Pantalla = "U-CPAR-T" Or Pantalla = "C-LISTA" Or Pantalla = "U-UNI-CAR" _
                Or Pantalla = "U-UNI-CPR" Or Pantalla = "U-TRA-CFA" Or Pantalla = "U-CLI-DPCR" Then
                Columnas.AllowSorting = False
            End If
            If Pantalla = "U-ETI-DPC" And Glo_Usu = "ADMIN" Then
                Columnas.AllowSorting = True
            End If


            ' Estilo de la Lista
            Grid(Gi(CType(dr("NOMLIS"), String))).TableStyles.Add(Columnas)

            ' Color de lineas sin Modificar
            Grid(Gi(CType(dr("NOMLIS"), String))).TableStyles(0).SelectionForeColor = Color.White
            ' Azul Claro 255,204,153 - Rojo Pálido 240,178,130 - Amarillo muy Pálido 251,243,197
            ' Rojo 215,23,23 Azul Marino 7,87,196
            Grid(Gi(CType(dr("NOMLIS"), String))).TableStyles(0).SelectionBackColor = System.Drawing.Color.Blue
            '
            '       SQL SELECT 
            '
            ' Select, INSERT Y BORRADO  -> Se hace directo Desde el FNO_LIS o el FIC_LIS
            '                              DesDe FSE_LIS o FIC_LIS
            '                              DesDe FORMA_LIS o FLI_LIS
            '                              DesDe BORRADO_LIS
            '                              DesDe INSERT_LIS
            '

            If Nada(dr("FSELIS"), False) Then
                ' The select source is FSELIS, or the table name FICLIS when FSELIS is empty, and
                ' is stored as Fse further down.
                ssql1 = Cadena(dr("FICLIS"))
            Else
                ssql1 = Cadena(dr("FSELIS"))
            End If

            ssql1 = Replace(ssql1, Cadena(dr("FICLIS")), Cadena(dr("FICLIS")))

            ' Orden de la lista
            Orden = Cadena(dr("CORLIS"))
            If Orden <> "" Then
                ' The short " D," marker becomes " DESC,". Example: "FECHA D,NUM" gives " ORDER BY
                ' FECHA DESC,NUM". A final " D" with no comma after it is not converted.
                Orden = Replace(Orden, " D,", " DESC,")
                Orden = " ORDER BY " & Orden
            End If

            Grid(Gi(CType(dr("NOMLIS"), String))).Con = Cadena(dr("CONLIS"))
            ' The length check keeps Mid from receiving a start below 1. Only connection strings
            ' ending in "ACTUALIZA)" pass through Quita_Parentesis.
            If Grid(Gi(CType(dr("NOMLIS"), String))).Con <> "" AndAlso Len(Grid(Gi(CType(dr("NOMLIS"), String))).Con) > 10 AndAlso Mid(Grid(Gi(CType(dr("NOMLIS"), String))).Con, Len(Grid(Gi(CType(dr("NOMLIS"), String))).Con) - 9, 10) = "ACTUALIZA)" Then
                Grid(Gi(CType(dr("NOMLIS"), String))).Con = Quita_Parentesis(Grid(Gi(CType(dr("NOMLIS"), String))).Con)
            End If

            ' Sel is the SELECT list from SELLIS with "|" separators turned into commas.
            Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Quita_Parentesis(Quita_Intros(dr("SELLIS"))), "|", ",")

            ' NO PERMITE EL DBO.FN PARA TRABAJAR CONTRA ACCES
            If Not SqlServer AndAlso InStr(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "DBO.FN") > 0 Then

                ' When the database is not SQL Server, Sel is rebuilt field by field and any field
                ' using DBO.FN becomes the literal 0. Example: fields A, DBO.FNX(B) AS C, D give
                ' "A,0,D".
                TOA = Get_Campos(Quita_Parentesis(Quita_Intros(dr("SELLIS"))))

                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = ""
                For ia = 1 To UBound(TOA)
                    If InStr(TOA(ia), "DBO.FN") > 0 Then TOA(ia) = 0
                    Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Grid(Gi(CType(dr("NOMLIS"), String))).Sel & TOA(ia) & ","
                Next
                ' The trailing comma left by the rebuild loop is dropped.
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Mid(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, 1, Len(Grid(Gi(CType(dr("NOMLIS"), String))).Sel) - 1)

            End If

            Grid(Gi(CType(dr("NOMLIS"), String))).Bda = Cadena(dr("BDALIS"))

            If InStr(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, " AS ") > 0 Then
                ' With aliases present, the type suffixes are removed from Sel so the SQL column
                ' names match the mapping names trimmed earlier. Example: "PRECIO AS PRECIO_N2"
                ' becomes "PRECIO AS PRECIO". Replace acts on the whole select text, not only on
                ' aliases.
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_NA", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_NB", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_NC", "")
                ' Elimina las coletillas CPR_NN acumulable
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_NN", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_ND", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_NK", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N0", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N1", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N2", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N3", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N4", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N5", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N6", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N7", "")
                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N8", "")

                ' Tipos numéricos que quedan sin quitar
                a = CShort(InStr(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_N"))
                ' After stripping, any "_N" still present is reported in development mode. "_NPAL"
                ' and "_NOPESADOS" are exempt, and the message shows only three characters.
                If a <> 0 AndAlso Mid(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, a, 5) = "_NPAL" Then
                    a = 0
                End If
                If InStr(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, "_NOPESADOS") > 0 Then
                    a = 0
                End If
                If a <> 0 AndAlso (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                    MsgBox("Posible Tipo Numérico de lista no contemplado : " & Mid(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, a, 3))
                End If

                ' Quita los alias iguales al campo: CAMPO AS CAMPO
                bI = False
                ' The loop finds each " AS ", takes the alias up to the next comma, and compares
                ' it with the same number of characters just before " AS ". Example: in "A,PRECIO
                ' AS PRECIO,B", a=9 and s2=19, so both pieces are "PRECIO" and the text becomes
                ' "A,PRECIO,B". An alias with no comma after it ends the loop unchecked.
                Pos_In = 1
                Do While Not bI
                    a = CShort(InStr(Pos_In, Grid(Gi(CType(dr("NOMLIS"), String))).Sel, " AS "))
                    If a > 0 Then
                        s2 = CShort(InStr(a, Grid(Gi(CType(dr("NOMLIS"), String))).Sel, ","))
                        If s2 > 0 Then
                            NamLis = Mid(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, a + 4, s2 - a - 4)
                            OldNamLis = ""
                            If a - (s2 - a) + 4 > 0 And s2 - a - 4 > 0 Then
                                OldNamLis = Mid(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, a - (s2 - a) + 4, s2 - a - 4)
                            End If
                            If NamLis = OldNamLis Then
                                Grid(Gi(CType(dr("NOMLIS"), String))).Sel = Replace(Grid(Gi(CType(dr("NOMLIS"), String))).Sel, NamLis & " AS " & NamLis, NamLis)
                            End If
                        Else
                            bI = True
                        End If
                    Else
                        bI = True
                    End If
                    If Pos_In = Len(Grid(Gi(CType(dr("NOMLIS"), String))).Sel) Then
                        bI = True
                    Else
                        Pos_In = CShort(a + 1)
                    End If
                Loop

            End If

            ' A zero ORTLIS leaves whatever TabOrd the grid already had.
            If Valor(dr("ORTLIS")) <> 0 Then Grid(Gi(CType(dr("NOMLIS"), String))).TabOrd = dr("ORTLIS")

            ' These raw configuration strings are kept on the grid object so the code that loads,
            ' inserts and deletes rows can read them later.
            Grid(Gi(CType(dr("NOMLIS"), String))).Fic = Cadena(dr("FICLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Fse = ssql1
            Grid(Gi(CType(dr("NOMLIS"), String))).Acc = Cadena(dr("ACCLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Foa = Cadena(dr("FOALIS"))

            ' FOALIS must name an existing text; otherwise only a warning is shown and the value
            ' is kept.
            If Grid(Gi(CType(dr("NOMLIS"), String))).Foa <> "" Then
                If Not Existe_Texto(Grid(Gi(CType(dr("NOMLIS"), String))).Foa) Then
                    MsgBox("AVISO: No existe el texto " & Grid(Gi(CType(dr("NOMLIS"), String))).Foa & " en pantalla " & Pantalla & " lista " & dr("NOMLIS") & " campo FOALIS")

                End If
            End If

            Grid(Gi(CType(dr("NOMLIS"), String))).Ult = Cadena(dr("ULTLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Acm = Cadena(dr("ACMLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Cor = Orden
            Grid(Gi(CType(dr("NOMLIS"), String))).Aac = Cadena(dr("AACLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Ado = Cadena(dr("ADOLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Pa1 = Cadena(dr("PA1LIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Pa2 = Cadena(dr("PA2LIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Aag = Cadena(dr("AAGLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Aan = Cadena(dr("AANLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Bor = Cadena(dr("BORLIS"))
            Grid(Gi(CType(dr("NOMLIS"), String))).Ins = Cadena(dr("INSLIS"))

            '################# AVISOS IMPORTANTES
            If Grid(Gi(CType(dr("NOMLIS"), String))).Fic <> "" Then
                ' Tabla anterior
                If Clv.Tables.IndexOf(Grid(Gi(CType(dr("NOMLIS"), String))).Fic) = -1 And
                    Not (Grid(Gi(CType(dr("NOMLIS"), String))).Ins = "N" Or Grid(Gi(CType(dr("NOMLIS"), String))).Ins = "X") Then

                    ' In development mode a list whose table is not in Clv is reported unless
                    ' INSLIS is N or X. The message shows Nombre even though Fic is the name
                    ' tested.
                    If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                        MsgBox("AVISO IMPORTANTE: El fichero " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre & " no está definido en el CONFIG" & vbCrLf &
                               "Ponga INSLIS = N ó X en el CONFIG para evitar este mensaje", MsgBoxStyle.SystemModal)
                    End If

                End If
            Else
                ' Tabla anterior
                If Clv.Tables.IndexOf(Grid(Gi(CType(dr("NOMLIS"), String))).Nombre) = -1 And
                    Not (Grid(Gi(CType(dr("NOMLIS"), String))).Ins = "N" Or Grid(Gi(CType(dr("NOMLIS"), String))).Ins = "X") Then
                    ' When FICLIS is empty the grid name itself is looked up in Clv, and the two
                    ' U-COM-FRU screens are exempt from the warning.
                    If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                        If Pantalla <> "U-COM-FRUT" And Pantalla <> "U-COM-FRUF" Then
                            MsgBox("AVISO IMPORTANTE: El fichero " & Grid(Gi(CType(dr("NOMLIS"), String))).Nombre & " no está definido en el CONFIG" & vbCrLf &
                                   "Ponga INSLIS = N ó X en el CONFIG para evitar este mensaje", MsgBoxStyle.SystemModal)
                        End If
                    End If
                End If
            End If

            '################# FIN AVISOS IMPORTANTES
            If Not Nada(dr("FNOLIS"), False) Then
                ' FNOLIS names the font family, and FTILIS codes 1 to 9 select the style. Any
                ' other code leaves the Regular style reset at the top of each row.
                FicSel = CType(dr("FNOLIS"), String)
                ' Tipo de Letra del Grid

                If dr("FTILIS") = "1" Then NuevoStyle = System.Drawing.FontStyle.Bold
                If dr("FTILIS") = "2" Then NuevoStyle = System.Drawing.FontStyle.Italic
                If dr("FTILIS") = "3" Then NuevoStyle = System.Drawing.FontStyle.Regular
                If dr("FTILIS") = "4" Then NuevoStyle = System.Drawing.FontStyle.Strikeout
                If dr("FTILIS") = "5" Then NuevoStyle = System.Drawing.FontStyle.Underline
                If dr("FTILIS") = "6" Then NuevoStyle = System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline
                If dr("FTILIS") = "7" Then NuevoStyle = System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline
                If dr("FTILIS") = "8" Then NuevoStyle = System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline
                If dr("FTILIS") = "9" Then NuevoStyle = System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic

                If GridFontSize <> 0 Then
                    ' GridFontSize acts as a minimum size and is written back into the DataRow.
                    If dr("FTALIS") < GridFontSize Then dr("FTALIS") = GridFontSize
                End If

                If Version11(EstFrm) Then
                    ' With Version11 the configured size is used as is; otherwise it is scaled
                    ' through Resolu like the grid bounds.
                    Grid(Gi(CType(dr("NOMLIS"), String))).Font = New Font(FicSel, CSng(dr("FTALIS")), NuevoStyle)
                Else
                    Grid(Gi(CType(dr("NOMLIS"), String))).Font = New Font(FicSel, Resolu(dr("FTALIS"), "X", PantaOriginalX, PantaOriginalY, "FONTSIZE"), NuevoStyle)
                End If
            Else
                If GridFontSize = 0 Then
                    ' Without FNOLIS the grid uses Arial at 10 or at GridFontSize, scaled through
                    ' Resolu.
                    Grid(Gi(CType(dr("NOMLIS"), String))).Font = New Font("ARIAL", Resolu(CStr(10), "X", PantaOriginalX, PantaOriginalY, "FONTSIZE"), NuevoStyle)
                Else
                    Grid(Gi(CType(dr("NOMLIS"), String))).Font = New Font("ARIAL", Resolu(CStr(GridFontSize), "X", PantaOriginalX, PantaOriginalY, "FONTSIZE"), NuevoStyle)
                End If
            End If

            ' Página del TAB
            v = CShort(Val(dr("TABLIS")))

            ' TABLIS is 1-based while TabPages is 0-based, so tab v goes into page v-1. Zero puts
            ' the grid directly on the form.
            If v <> 0 Then
                If Nada(Grid_Tab(v), False) Then Grid_Tab(v) = CStr(dr("NOMLIS"))
                Tab.TabPages.Item(v - 1).Controls.Add(Grid(Gi(CType(dr("NOMLIS"), String))))
            Else
                Controls.Add(Grid(Gi(CType(dr("NOMLIS"), String))))
            End If
            Grid(Gi(CType(dr("NOMLIS"), String))).Tab = v

            ' Grid_Config_Ok failing aborts the whole setup: Saliendo is set, the form closes, and
            ' the remaining rows and both later passes never run.
            If Not Grid_Config_Ok(CShort(Gi(CType(dr("NOMLIS"), String)))) Then
                Saliendo = True
                Close()
                Exit Sub
            End If


            ' And binds tighter than Or, so this hides HCOM or HART only on M-ART, and only when
            ' the costs entry exists.
            If UBound(Comun_Publico.DsCFGPRE.Tables(0).Select("CLACFGPRE='INICIO-PANT-COSTES'")) <> -1 AndAlso (Pantalla = "M-ART" And Grid(Gi(CType(dr("NOMLIS"), String))).Nombre = "HCOM" Or Pantalla = "M-ART" And Grid(Gi(CType(dr("NOMLIS"), String))).Nombre = "HART") Then
                Grid(Gi(CType(dr("NOMLIS"), String))).Visible = False
            End If

        Next xi


        ' Listas editables y borrables

        For qq = 1 To Tot_Grids
            ' Fli collects the Clv table's column names in order, and Gli the Campos_Grid column
            ' names at the same positions, for the order check.
            Dim Fli As String = ""
            Dim Gli As String = ""


            ' A list with no table or with INSLIS X is not editable, while M makes it editable
            ' even if it was not. B alone makes it non-deletable.
            If Grid(qq).Fic = "" Then Grid_Editable(qq) = False
            If Grid(qq).Ins = "X" Then Grid_Editable(qq) = False

            If Grid(qq).Ins = "M" And Grid_Editable(qq) = False Then Grid_Editable(qq) = True

            If Grid(qq).Ins = "B" Then
                Grid_Borrable(qq) = False
            Else
                Grid_Borrable(qq) = True
            End If


            ' Each column of the Clv table must occur in Sel. InStr matches substrings, so a name
            ' contained in a longer field name also passes. A missing one closes the form.
            If Grid_Editable(qq) And Not Clv.Tables.IndexOf(Grid(qq).Fic) = -1 Then
                For util = 0 To CShort(Clv.Tables(Grid(qq).Fic).Columns.Count - 1)
                    If InStr(Grid(qq).Sel, Clv.Tables(Grid(qq).Fic).Columns.Item(util).ColumnName) = 0 Then
                        MsgBox("Error en la configuración de la lista " & Grid(qq).Nombre & ". El campo " & Clv.Tables(Grid(qq).Fic).Columns.Item(util).ColumnName & " debe pertenecer a la lista, ya que es una lista modificable.", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                        Saliendo = True
                        Close()
                        Exit Sub
                    End If
                    Fli = Fli & "," & Clv.Tables(Grid(qq).Fic).Columns.Item(util).ColumnName
                    If util <= Campos_Grid(qq).Columns.Count - 1 Then Gli = Gli & "," & Campos_Grid(qq).Columns.Item(util).ColumnName
                Next
                ' The leading comma added by the first append is dropped from both lists.
                Fli = Mid(Fli, 2, Len(Fli) - 1)
                Gli = Mid(Gli, 2, Len(Gli) - 1)

                'ORDEN DE CAMPOS EDITABLES TIENE QUE IR DEFINIDOS POR LISTA ENTERA EN MENU PANTALLAS.

                If Fli <> Gli AndAlso (Pantalla = "M-MODETC" And Grid(qq).Nombre <> "ARACO2" Or Pantalla = "M-CRC" And Grid(qq).Nombre <> "DRC2") Then
                    MsgBox("AVISO: Pantalla " & Pantalla & ".Lista " & Grid(qq).Nombre & " El orden de los campos " & Gli & " debería ser " & Fli, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, Nothing)
                End If

            End If
        Next qq

        ' The loop stops at UBound(MTxt) - 1, so the last MTxt slot is not visited. A visible text
        ' tied to an editable list but missing from its Sel is reported only on SQL Server.
        For i As Int16 = 0 To UBound(MTxt) - 1
            If MTxt(i).Lis <> "" AndAlso Grid_Editable(Gi(MTxt(i).Lis)) AndAlso (MTxt(i).VisSN And InStr(Grid(Gi(MTxt(i).Lis)).Sel, MTxt(i).Nombre) = 0) Then
                If SqlServer Then
                    MsgBox("AVISO : Texto " & MTxt(i).Nombre & " edición incorrecta. No está en la lista " & MTxt(i).Lis & vbCr & "Compruebe si tiene alguna Preferencia en la pantalla " & Pantalla & " y en la lista " & MTxt(i).Lis, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, Nothing)
                End If
            End If
        Next


    End Sub

End Class
