Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Text
Imports System.Threading.Thread
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Gma.QrCodeNet.Encoding
Imports Microsoft.PointOfService
Imports Microsoft.Win32
Imports MimeKit
Imports MimeKit.Encodings
Imports [Select].Pdf
Imports SigPlusNET
Partial Public Class FR_MANT
    Inherits Form

    Public Function Traduce_Campos(Tira As String, Optional Cambia_Arrobas_Por_Dato_Comun As Boolean = False) As String
        'Sustituimos en la cadena TIRA todos los indicadores de textos (Entre arrobas)
        '                         Variables de Usuario (Empiezan por !V-)
        '                         Indicadores de bucle (Empiezan por !D-)
        ' a su contenido correspondiente

        '15/03/2011 añadimos lectura de los datos de un GRID
        '07/03/2023 Incluimos la lectura de la tabla Ds_COMUN
        '28/05/2023 DETECTO QUE SE USA EL | EN UN TEXTO Y AVISO PORQUE NO SE DEBE USAR PORQUE LO ESTÁ USANDO WNZENVAVIK
        Dim RDo As String
        ' Output buffer; every branch only appends to it and nothing is removed, so text before a
        ' marker is already final when the marker is resolved.
        Dim TDat As New StringBuilder
        Dim i As Int16
        Dim ju As Integer
        Dim Registro_Dato As String
        Dim Nombre As New StringBuilder
        Dim Nombre_Grid As New StringBuilder
        ' The screen text field found for an @ name; its Tip, Formato, Text and editing state
        ' decide how the value is written.
        Dim VxT As MiTextbox
        ' Set once the current ! marker is resolved. Each If block after the Select checks it
        ' first, so each marker is handled by at most one of them, in this order: loop data,
        ' Ds_Comun, user variables, numbers, texts, counters, parameters and finally the generic
        ' lookup.
        Dim Busca_Rutinas_Texto As Boolean
        Dim Primera_Letra_L As Boolean
        Dim Primera_Letra_K As Boolean
        Dim Primera_Letra_M As Boolean
        Dim Lee_Dato_No_Formateado As Boolean
        Dim Lee_Dato_Var_No_Formateado As Boolean
        Dim Dato_Bucle As Boolean
        Dim Dato_Comun As Boolean
        Dim Dato_Var As Boolean
        Dim Dato_Num As Boolean
        Dim Dato_Txt As Boolean
        Dim Dato_Par As Boolean
        Dim Dato_Contador As Boolean
        Dim Cambio_Formato_Texto As Boolean
        Dim Nt_Fic As Boolean
        Dim MN As String
        ' Fast exit: a string with neither marker character is returned unchanged without being
        ' scanned.
        If InStr(Tira, "!") = 0 And InStr(Tira, "@") = 0 Then
            Traduce_Campos = Tira : Exit Function
        End If
        TDat.Clear()
        Busca_Rutinas_Texto = False
        i = 0
        ' i is a 1-based position for Mid and is incremented at the top of each pass. A branch
        ' that stops on a character that must start a new marker moves i back by one, so the next
        ' pass lands on it again.
        Do While i < Tira.Length
            i = i + 1 'Avanza al siguiente carácter
            Registro_Dato = Mid(Tira, i, 1)
            If Registro_Dato = "@" Then
                Nombre.Clear()
                Nombre_Grid.Clear()
                Primera_Letra_L = False
                Primera_Letra_K = False
                Primera_Letra_M = False
                ' A grid reference has the form @L-GRID-COLUMN (current row), @K-GRID-COLUMN
                ' (previous row) or @M-GRID-COLUMN (next row); the grid name is read up to the
                ' next dash, so @L-GR1-CODART gives grid GR1 and column CODART.
                If Mid(Tira, i, 3) = "@L-" Or Mid(Tira, i, 3) = "@K-" Or Mid(Tira, i, 3) = "@M-" Then
                    If Mid(Tira, i, 3) = "@L-" Then Primera_Letra_L = True
                    If Mid(Tira, i, 3) = "@K-" Then Primera_Letra_K = True
                    If Mid(Tira, i, 3) = "@M-" Then Primera_Letra_M = True
                    ' Moves from the @ past the three-character prefix onto the first character of
                    ' the grid name.
                    i = i + 3
                    Do While Mid(Tira, i, 1) <> "-"
                        Nombre_Grid.Append(Mid(Tira, i, 1))
                        i = i + 1
                    Loop
                End If
                ' Steps past the closing dash of a grid reference, or past the @ of a plain field
                ' reference, onto the first character of the name.
                i = i + 1
                ' The name ends at the first delimiter in the set or at the end of the string.
                ' When the whole string contains both PDF and _@, an underscore also ends the
                ' name, so @NAME_@OTHER yields two references. Because the apostrophe is a
                ' delimiter, a name never contains one.
                Do While i <= Len(Tira) And InStr("[]!¿?*/()" & Chr(34) & "\' ;,:-.+|%&@#^€", Mid(Tira, i, 1)) = 0 And Not (
                InStr(Tira, "PDF") > 0 And Mid(Tira, i, 1) = "_" And InStr(Tira, "_@") > 0)
                    Nombre.Append(Mid(Tira, i, 1))
                    i = i + 1
                Loop
                ' No grid part: the name refers to a screen text field and is replaced by its
                ' current contents.
                If Nombre_Grid.ToString = "" Then
                    If Existe_Texto(Nombre.ToString) And Cambia_Arrobas_Por_Dato_Comun = False Then
                        VxT = Texto(Nombre.ToString)
                        ' Numeric field. Inside an UPDATE or WHERE statement, unless the string is
                        ' a FUN-VALOR--SQL call, the raw text goes through Valor_Str, which per
                        ' the debug message turns commas into dots. The words are looked for
                        ' anywhere in the string, not only around this marker.
                        If VxT.Tip = "N" Then
                            If InStr(Tira, "FUN-VALOR--SQL") = 0 And (InStr(Tira, "UPDATE") > 0 Or InStr(Tira, "WHERE") > 0) Then
                                TDat.Append(Valor_Str(VxT.Text))  'Si va en una cadena de texto lo cambiamos por un punto
                                If Glo_Desarrollo = True Or Glo_DesarrolloBraletro = True Then
                                    Depura("           *** Precaución: Cambiando valores , por . para Sql *** Porque hay un UPDATE o WHERE en la instrucción ***", False)
                                End If
                            Else
                                ' Otherwise the text is parsed through the field's Formato and
                                ' turned back into a string, which for very large or very small
                                ' values can come out in exponent form such as 1E+15.
                                RDo = Valor(mk_edit(VxT.Formato, VxT.Text, False))
                                If InStr(RDo, "E") > 0 Then
                                    'Si el valor sale en notación exponencial lo pasamos a un formato sin E
                                    RDo = Format(Valor(mk_edit(VxT.Formato, VxT.Text, False)), "#########0.0000000000")
                                    ' Reformats with ten decimals and drops them only when all ten
                                    ' are zero. With a comma decimal separator, 1E+15 becomes
                                    ' 1000000000000000,0000000000 and then 1000000000000000, while
                                    ' 1E-05 stays 0,0000100000.
                                    RDo = Replace(RDo, ",0000000000", "") 'Quitamos los 10 ceros y la coma de forma que segurías pudiendo poner 2 decimales por ejemplo
                                End If
                                TDat.Append(RDo)
                            End If
                        Else
                            ' Warns about a | in an editable, enabled text field. No warning is
                            ' shown on screens whose names contain the listed codes or on the
                            ' TAC-TEC screen, for the fields FMUDES, CRYSTALFOR and MENSAJE, or
                            ' while Aceptando or Buscando is set. The value is still substituted
                            ' unchanged after the warning.
                            If VxT.Nombre <> "FMUDES" And (InStr(Pantalla, "M-PAR") = 0 And InStr(Pantalla, "U-ACCIONES") = 0 _
                            And InStr(Pantalla, "M-CFGPRE") = 0 And InStr(Pantalla, "U-CFG") = 0 And InStr(Pantalla, "M-CFGTAR") = 0) _
                            And InStr(VxT.Text, "|") > 0 And UCase(VxT.Nombre) <> "CRYSTALFOR" And Aceptando = False And UCase(VxT.Nombre) <> "MENSAJE" _
                            And Pantalla <> "TAC-TEC" AndAlso (VxT.ReadOnly = False And VxT.Enabled = True And Buscando = False) Then
                                MsgBox("*** AVISO IMPORTANTE *** Ha usado el carácter | en el texto " & VxT.Nombre & vbCrLf & vbCrLf _
                                & "El carácter | es un carácter especial dentro de Prinerex y su uso debería evitarse para no alterar" & vbCrLf _
                                & "el normal funcionamiento de la aplicación." & vbCrLf & vbCrLf & "Sustitúyalo por otro carácter como el / por ejemplo.", MsgBoxStyle.Critical, "*** IMPORTANTE ***")
                            End If
                            ' Trailing spaces are kept only on the TAC-TEC screen; everywhere else
                            ' they are trimmed before substitution.
                            If Pantalla = "TAC-TEC" Then
                                MN = VxT.Text
                            Else
                                MN = RTrim(VxT.Text)
                            End If
                            ' Only the totals of ( and ) are compared, not their order. When they
                            ' differ, every parenthesis in the value becomes #a# or #b#, so Caja
                            ' (grande becomes Caja #a#grande. Balanced values, the string
                            ' @ACCIONES itself and the U-CFG screen keep them as typed.
                            If InStr(MN, "(") > 0 Or InStr(MN, ")") > 0 Then
                                Dim Par_Abier As Int16 = 0
                                Dim Par_Ciera As Int16 = 0
                                Dim L_P As Integer = Len(MN)
                                For ju = 1 To L_P
                                    If Mid(MN, ju, 1) = "(" Then
                                        Par_Abier = Par_Abier + 1
                                    End If
                                    If Mid(MN, ju, 1) = ")" Then
                                        Par_Ciera = Par_Ciera + 1
                                    End If
                                Next
                                'Comprobamos si hay algun paréntesis desemparejado
                                If Par_Abier <> Par_Ciera And Tira <> "@ACCIONES" And Pantalla <> "U-CFG" Then
                                    MN = Replace(MN, "(", "#a#")
                                    MN = Replace(MN, ")", "#b#")
                                End If
                            End If
                            TDat.Append(MN)
                        End If
                    ElseIf Cambia_Arrobas_Por_Dato_Comun = True Then
                        ' A name found in the NOMTXT column of DsTAM's first table, compared
                        ' upper-cased, is rewritten as the loop-data marker !D-NAME; any other
                        ' name keeps its @ form.
                        If UBound(DsTAM.Tables(0).Select("NOMTXT = '" & UCase(Nombre.ToString) & "'")) <> -1 Then
                            TDat.Append("!D-" & Nombre.ToString)
                        Else
                            TDat.Append("@" & Nombre.ToString)
                        End If
                    Else
                        ' A name that is not an existing text field is copied back as @NAME,
                        ' unresolved.
                        TDat.Append("@" & Nombre.ToString)
                    End If
                Else
                    ' The grid name ___ means the main list Lista. The L, K and M flags are not
                    ' consulted here, so the current row is read whatever the prefix.
                    If Nombre_Grid.ToString = "___" Then
                        'Estamos leyendo el indicador del grid
                        If ListaDs.Tables.Count > 0 Then
                            If Lista.CurrentRowIndex <> -1 Then
                                ' The column is located by name in the first table of ListaDs.
                                ' String cells go through Cadena; other types are appended as
                                ' objects.
                                If Lista.Item(Lista.CurrentCell.RowNumber, ListaDs.Tables(0).Columns.IndexOf(Nombre.ToString)).GetType().ToString() = "System.String" Then
                                    TDat.Append(Cadena(Lista.Item(Lista.CurrentCell.RowNumber, ListaDs.Tables(0).Columns.IndexOf(Nombre.ToString))))
                                Else
                                    TDat = TDat.Append(Lista.Item(Lista.CurrentCell.RowNumber, ListaDs.Tables(0).Columns.IndexOf(Nombre.ToString)))
                                End If
                            End If
                        End If
                    Else
                        'Buscamos columna
                        Dim DG As FormattableTextBoxColumn = Grid(Gi.Item(Nombre_Grid.ToString)).TableStyles.Item(0).GridColumnStyles.Item(Nombre.ToString)
                        ' Position of the named column style within the first table style of the
                        ' grid that Gi maps the grid name to; -1 when no such style exists.
                        Dim Nr_Col As Int16 = Grid(Gi.Item(Nombre_Grid.ToString)).TableStyles.Item(0).GridColumnStyles.IndexOf(DG)
                        If GridDs(Gi.Item(Nombre_Grid.ToString)) IsNot Nothing AndAlso GridDs(Gi.Item(Nombre_Grid.ToString)).Tables.Count > 0 Then
                            ' Nothing is appended unless the grid has a data source whose first
                            ' table has rows, a current row and the named column.
                            If Grid(Gi.Item(Nombre_Grid.ToString)).CurrentRowIndex <> -1 And Nr_Col <> -1 And GridDs(Gi.Item(Nombre_Grid.ToString)).Tables(0).Rows.Count <> 0 Then
                                If Primera_Letra_L = True Then
                                    'Estamos leyendo el indicador del grid
                                    TDat.Append(Cadena(Grid(Gi.Item(Nombre_Grid.ToString)).Item(Grid(Gi.Item(Nombre_Grid.ToString)).CurrentCell.RowNumber, Nr_Col)))
                                End If
                                ' Previous row; on the first row nothing is appended.
                                If Primera_Letra_K = True Then
                                    If Grid(Gi.Item(Nombre_Grid.ToString)).CurrentCell.RowNumber - 1 >= 0 Then
                                        TDat.Append(Cadena(Grid(Gi.Item(Nombre_Grid.ToString)).Item(Grid(Gi.Item(Nombre_Grid.ToString)).CurrentCell.RowNumber - 1, Nr_Col)))
                                    End If
                                End If
                                If Primera_Letra_M = True Then
                                    ' Next row; when the current row is the last one, the row
                                    ' before last is read instead. With 5 rows and the cursor on
                                    ' row 4, row 3 is used; with a single row nothing is appended.
                                    If Grid(Gi.Item(Nombre_Grid.ToString)).CurrentCell.RowNumber + 1 > GridDs(Gi.Item(Nombre_Grid.ToString)).Tables(0).Rows.Count - 1 Then
                                        If GridDs(Gi.Item(Nombre_Grid.ToString)).Tables(0).Rows.Count - 2 >= 0 Then
                                            TDat.Append(Cadena(Grid(Gi.Item(Nombre_Grid.ToString)).Item(GridDs(Gi.Item(Nombre_Grid.ToString)).Tables(0).Rows.Count - 2, Nr_Col)))
                                        End If
                                    Else
                                        TDat.Append(Cadena(Grid(Gi.Item(Nombre_Grid.ToString)).Item(Grid(Gi.Item(Nombre_Grid.ToString)).CurrentCell.RowNumber + 1, Nr_Col)))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' The character that ended the name is re-queued when it is another @, otherwise
                ' copied literally; a ! that ends an @ name is therefore copied as plain text and
                ' not read as a marker.
                If i <= Len(Tira) Then
                    If Mid(Tira, i, 1) = "@" Then
                        i = i - 1 'Si termina en arroba volvemos a posicionar a la arroba para que pueda tratarlo en la siguiente vuelta
                    Else
                        TDat.Append(Mid(Tira, i, 1))
                    End If
                End If
            ElseIf Registro_Dato = "!" Then
                Nombre.Clear()
                Dato_Bucle = False
                Dato_Comun = False
                Dato_Var = False
                Dato_Num = False
                Dato_Txt = False
                Dato_Contador = False
                Dato_Par = False
                Busca_Rutinas_Texto = False
                ' Each three-character prefix chooses where the name is read from and leaves i on
                ' the dash, so the shared step after the Select skips it.
                Select Case Mid(Tira, i, 3)
                    Case "!N-" 'Numerico
                        Dato_Num = True
                        i = i + 2
                        Nombre.Clear()
                        Lee_Dato_No_Formateado = True
                        ' Looks back at the 14 characters ending at the dash. After ASIGNACION=
                        ' the marker is kept as literal text instead of its value; the !T-, !D-
                        ' and !V- cases check the same way.
                        If i >= 15 Then
                            If Mid(Tira, i - 13, 14) = "ASIGNACION=!N-" Then Lee_Dato_No_Formateado = False
                        End If
                    Case "!T-" 'Texto
                        Dato_Txt = True
                        i = i + 2
                        Nombre.Clear()
                        Lee_Dato_No_Formateado = True
                        If i >= 15 Then
                            If Mid(Tira, i - 13, 14) = "ASIGNACION=!T-" Then Lee_Dato_No_Formateado = False
                        End If
                    ' !P- names may contain dashes; see the reading loop below.
                    Case "!P-" 'Parámetros de interface
                        Dato_Par = True
                        i = i + 2
                        Nombre.Clear()
                    Case "!D-" 'Datos del bucle
                        i = i + 2
                        ' Without a current loop row Dato_Bucle stays False, so the name falls
                        ' through to the generic lookup at the end, without its !D- prefix.
                        If Fila_Comun IsNot Nothing Then
                            Dato_Bucle = True
                            Nombre.Clear()
                            Lee_Dato_No_Formateado = True
                            If i >= 15 Then
                                If Mid(Tira, i - 13, 14) = "ASIGNACION=!D-" Then Lee_Dato_No_Formateado = False
                            End If
                        End If
                    ' Ds_Comun values have no ASIGNACION= exception; they are always resolved.
                    Case "!M-" 'Datos de Ds_Comun
                        i = i + 2
                        Dato_Comun = True
                        Nombre.Clear()
                        Lee_Dato_No_Formateado = True
                    Case "!V-" 'Datos de bucle de Variables de Usuario
                        i = i + 2
                        If Fila_Var IsNot Nothing Then
                            Dato_Var = True
                            Nombre.Clear()
                            Lee_Dato_Var_No_Formateado = True
                            If i >= 15 Then
                                If Mid(Tira, i - 13, 14) = "ASIGNACION=!V-" Then Lee_Dato_Var_No_Formateado = False
                            End If
                        End If
                    Case "!C-" 'Contador
                        Dato_Contador = True
                        i = i + 2
                        Nombre.Clear()
                    ' !E- is resolved inside the Select. The name is compared with the contents of
                    ' the fields T01CES to T40CES and replaced by the counterpart P01CES to P40CES
                    ' of the first match, or by nothing if none matches. i is left on the
                    ' delimiter after the name.
                    Case "!E-"
                        i = i + 3
                        Nombre.Clear()
                        Do While i <= Len(Tira) And InStr("[]!¿?*/()" & Chr(34) & "\' ;,:-.+|%&@#^€", Mid(Tira, i, 1)) = 0
                            Nombre.Append(Mid(Tira, i, 1))
                            i = i + 1
                        Loop
                        Dim Rp As String = ""
                        For ju = 1 To 40
                            If TextoText("T" & Format(ju, "00") & "CES") = Nombre.ToString Then
                                Rp = TextoText("P" & Format(ju, "00") & "CES")
                                Exit For
                            End If
                        Next
                        TDat.Append(Rp)
                        Busca_Rutinas_Texto = True
                    ' !FIC (four characters) is replaced by Fic, and i moves to the character
                    ' after it. Any other ! starts a generic name that keeps its leading !, such
                    ' as !ULTENF.
                    Case Else
                        If Mid(Tira, i, 4) = "!FIC" Then
                            If Busca_Rutinas_Texto = False Then
                                'Obtención del Identificador del Cliente Del Braletro
                                'Solo para MANT
                                Busca_Rutinas_Texto = True
                                i = i + 4
                                TDat.Append(Fic)
                            End If
                        Else
                            Nombre.Clear()
                            Nombre.Append("!")
                        End If
                End Select
                If Busca_Rutinas_Texto = False Then
                    ' Skips the dash of a prefixed marker, or the ! of a generic one.
                    i = i + 1
                    If Dato_Par = True Then
                        ' Parameter names use the delimiter set without the dash, so a dash
                        ' belongs to the name unless @ or a digit follows it. For !P-TIPO-IVA-1
                        ' the name is TIPO-IVA, and the -1 after it is copied literally.
                        Do While i <= Len(Tira) And InStr(Replace("[]!¿?*/()" & Chr(34) & "\' ;,:-.+|%&@#^€", "-", ""), Mid(Tira, i, 1)) = 0
                            If Mid(Tira, i, 1) = "-" AndAlso (Mid(Tira, i + 1, 1) = "@" Or IsNumeric(Mid(Tira, i + 1, 1))) Then
                                Exit Do
                            End If
                            Nombre.Append(Mid(Tira, i, 1))
                            i = i + 1
                        Loop
                    Else
                        ' A bracketed loop name such as !D-[NOMBRE LARGO] may contain delimiters,
                        ' spaces included. Reading stops at ], which is then skipped and not
                        ' copied.
                        If Mid(Tira, i, 1) = "[" And Dato_Bucle = True Then
                            i = i + 1
                            Do While i <= Len(Tira) And Mid(Tira, i, 1) <> "]" 'Estamos leyendo bucles
                                Nombre.Append(Mid(Tira, i, 1))
                                i = i + 1
                            Loop 'Lee datos de bucles hasta que encuentra un ]
                            i = i + 1
                        Else
                            ' For !D-, !V- and !T- markers an underscore also ends the name
                            ' whenever the string contains _!D- or _!T- anywhere;
                            ' !D-CODART_!D-LINEA gives CODART, a literal underscore and then
                            ' LINEA.
                            Do While i <= Len(Tira) And InStr("[]!¿?*/()" & Chr(34) & "\' ;,:-.+|%&@#^€", Mid(Tira, i, 1)) = 0 And Not ((Dato_Bucle Or Dato_Var Or Dato_Txt) And Mid(Tira, i, 1) = "_" And
                                (InStr(Tira, "_!D-") > 0 Or InStr(Tira, "_!T-") > 0))
                                Nombre.Append(Mid(Tira, i, 1))
                                i = i + 1
                            Loop 'Lee datos hasta que encuentra un carácter extraño
                        End If
                    End If
                End If
                ' Two loop-data names are resolved before any column lookup, even after
                ' ASIGNACION=. ACUx reads accumulator x through Contador_Acu and formats it with
                ' the pattern 0000000; Nt_Fic is never assigned in this method, so it is passed as
                ' False. PREGUNTAx asks the user, offering x as the default answer.
                If Busca_Rutinas_Texto = False And Dato_Bucle = True Then
                    If Mid(Nombre.ToString, 1, 3) = "ACU" Then 'ACUMULADOR de variables de usuario
                        TDat.Append(formato(Contador_Acu(Nt_Fic, "", "G", Replace(Nombre.ToString, "ACU", ""), "", "", "", "", "", "", ""), "0000000", 0))
                        Busca_Rutinas_Texto = True
                    End If
                    If Mid(Nombre.ToString, 1, 8) = "PREGUNTA" Then 'Permite al usuario introducir un dato que se asignará a la variable de sistema
                        TDat.Append(InputBox("Introduzca dato", "Introduzca dato", Replace(Nombre.ToString, "PREGUNTA", "")))
                        Busca_Rutinas_Texto = True
                    End If
                End If
                If Busca_Rutinas_Texto = False And Dato_Bucle = True Then
                    Busca_Rutinas_Texto = True
                    ' Column lookup tries Fila_Comun first, then Fila_Comu2 when the column is
                    ' missing there; when neither has it a warning is shown and nothing is
                    ' appended.
                    If Lee_Dato_No_Formateado = True Then
                        If Fila_Comun Is Nothing Then
                            MsgBox("AVISO: No hay datos en Fila_Comun", MsgBoxStyle.Critical)
                        ElseIf Fila_Comun.Table.Columns.IndexOf(Nombre.ToString) = -1 Then
                            If Fila_Comu2 IsNot Nothing Then
                                If Fila_Comu2.Table.Columns.IndexOf(Nombre.ToString) = -1 Then
                                    MsgBox("AVISO: " & Nombre.ToString & " no existe en los datos del bucle", MsgBoxStyle.Critical)
                                Else
                                    ' A DBNull cell is written back into the row itself. Numeric
                                    ' columns get 0 and columns of other types get an empty
                                    ' string, but string and date columns stay DBNull, which
                                    ' appends as an empty string.
                                    If Fila_Comu2(Nombre.ToString) Is DBNull.Value Then
                                        Select Case Fila_Comu2.Table.Columns(Nombre.ToString).DataType.ToString
                                            Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Byte"
                                                Fila_Comu2(Nombre.ToString) = 0
                                            Case "System.String", "System.DateTime"
                                            Case Else
                                                Fila_Comu2(Nombre.ToString) = ""
                                        End Select
                                    End If
                                    ' With Edita_Numeros_Ds_Comun set, numeric values are edited
                                    ' through mk_edit with format 1 and the AVICAP newline escape
                                    ' is not applied. Otherwise values are appended as they are,
                                    ' except that in AVICAP each CrLf becomes #NL#.
                                    If Edita_Numeros_Ds_Comun = True Then
                                        Select Case Fila_Comu2(Nombre.ToString).GetType().ToString()
                                            Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Byte"
                                                TDat.Append(mk_edit("1", Fila_Comu2(Nombre.ToString), False))
                                            Case "System.String", "System.DateTime"
                                                TDat.Append(Fila_Comu2(Nombre.ToString))
                                            Case Else
                                                TDat.Append(Fila_Comu2(Nombre.ToString))
                                        End Select
                                    Else
                                        If Nombre.ToString = "AVICAP" Then
                                            TDat.Append(Replace(Fila_Comu2(Nombre.ToString), vbCrLf, "#NL#"))
                                        Else
                                            TDat.Append(Fila_Comu2(Nombre.ToString))
                                        End If
                                    End If
                                End If
                            Else
                                MsgBox("AVISO: " & Nombre.ToString & " no existe en los datos del bucle", MsgBoxStyle.Critical)
                            End If
                        Else
                            ' Same DBNull write-back and output rules as for Fila_Comu2, applied
                            ' to the main loop row.
                            If Fila_Comun(Nombre.ToString) Is DBNull.Value Then
                                Select Case Fila_Comun.Table.Columns(Nombre.ToString).DataType.ToString
                                    Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Byte"
                                        Fila_Comun(Nombre.ToString) = 0
                                    Case "System.String", "System.DateTime"
                                    Case Else
                                        Fila_Comun(Nombre.ToString) = ""
                                End Select
                            End If
                            If Edita_Numeros_Ds_Comun = True Then
                                Select Case Fila_Comun(Nombre.ToString).GetType().ToString()
                                    Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Byte"
                                        TDat.Append(mk_edit("1", Fila_Comun(Nombre.ToString), False))
                                    Case "System.String", "System.DateTime"
                                        TDat.Append(Fila_Comun(Nombre.ToString))
                                    Case Else
                                        TDat.Append(Fila_Comun(Nombre.ToString))
                                End Select
                            Else
                                If Nombre.ToString = "AVICAP" Then
                                    TDat.Append(Replace(Fila_Comun(Nombre.ToString), vbCrLf, "#NL#"))
                                Else
                                    TDat.Append(Fila_Comun(Nombre.ToString))
                                End If
                            End If
                        End If
                    Else
                        ' After ASIGNACION= the marker is kept as literal !D-name.
                        TDat.Append("!D-" & Nombre.ToString)
                    End If
                End If
                If Busca_Rutinas_Texto = False And Dato_Comun = True Then
                    Busca_Rutinas_Texto = True
                    ' Ds_Comun lookups are delegated with the full !M- marker.
                    TDat.Append(Version7.XML_Ds_Comun_Dato("!M-" & Nombre.ToString))
                End If
                If Busca_Rutinas_Texto = False And Dato_Var = True Then
                    Busca_Rutinas_Texto = True
                    ' User-variable rows get the same DBNull write-back but no number editing. A
                    ' missing row or column shows a warning and appends nothing.
                    If Lee_Dato_Var_No_Formateado = True Then
                        If Fila_Var Is Nothing Then
                            MsgBox("AVISO: No hay datos en Fila_Var", MsgBoxStyle.Critical)
                        Else
                            If Fila_Var.Table.Columns.IndexOf(Nombre.ToString) = -1 Then
                                MsgBox("AVISO: " & Nombre.ToString & " no existe en los datos del bucle", MsgBoxStyle.Critical)
                            Else
                                If Fila_Var(Nombre.ToString) Is DBNull.Value Then
                                    Select Case Fila_Var.Table.Columns(Nombre.ToString).DataType.ToString
                                        Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Byte"
                                            Fila_Var(Nombre.ToString) = 0
                                        Case "System.String", "System.DateTime"
                                        Case Else
                                            Fila_Var(Nombre.ToString) = ""
                                    End Select
                                End If
                                TDat.Append(Fila_Var(Nombre.ToString))
                            End If
                        End If
                    Else
                        TDat.Append("!V-" & Nombre.ToString)
                    End If
                End If
                If Busca_Rutinas_Texto = False And Dato_Num = True Then
                    Busca_Rutinas_Texto = True
                    If Lee_Dato_No_Formateado = True Then
                        ' The name is parsed with Val and converted by CInt, so !N-3 reads
                        ' Num_Comun(3) and a name without leading digits reads index 0.
                        TDat.Append(Num_Comun(CInt(Val(Nombre.ToString))))
                    Else
                        TDat.Append("!N-" & Nombre.ToString)
                    End If
                End If
                If Busca_Rutinas_Texto = False And Dato_Txt = True Then
                    Busca_Rutinas_Texto = True
                    If Lee_Dato_No_Formateado = True Then
                        ' Same index parsing as !N-; the text then gets the same parenthesis
                        ' masking as a screen field.
                        Dim Acor As String = Txt_Comun(CInt(Val(Nombre.ToString)))
                        If InStr(Acor, "(") > 0 Or InStr(Acor, ")") > 0 Then
                            Dim Par_Abier As Int16 = 0
                            Dim Par_Ciera As Int16 = 0
                            Dim L_P As Integer = Len(Acor)
                            For ju = 1 To L_P
                                If Mid(Acor, ju, 1) = "(" Then
                                    Par_Abier = Par_Abier + 1
                                End If
                                If Mid(Acor, ju, 1) = ")" Then
                                    Par_Ciera = Par_Ciera + 1
                                End If
                            Next
                            'Comprobamos si hay algun parentesis desemparejado
                            If Par_Abier <> Par_Ciera And Tira <> "@ACCIONES" And Pantalla <> "U-CFG" Then
                                Acor = Replace(Acor, "(", "#a#")
                                Acor = Replace(Acor, ")", "#b#")
                            End If
                        End If
                        TDat.Append(Acor)
                    Else
                        TDat.Append("!T-" & Nombre.ToString)
                    End If
                End If
                If Busca_Rutinas_Texto = False And Dato_Contador = True Then
                    Busca_Rutinas_Texto = True
                    ' Counter value read through Contador_Acu with mode L over the Cnn connection.
                    TDat.Append(Contador_Acu(False, Cnn, "L", Nombre.ToString, "", "", "", "", "", "", ""))
                End If
                If Busca_Rutinas_Texto = False And Dato_Par = True Then
                    Busca_Rutinas_Texto = True
                    TDat.Append(Par(Nombre.ToString)) 'Parámetro del BRALETRO
                End If
                ' Generic marker, whose name still starts with !. !ULTENF gives the contents of
                ' the text field named by Ultimo_Txt; anything else goes to
                ' Version7.Dato_Especial, and unless Cambio_Formato_Texto is then True the name,
                ' leading ! included, is copied back unchanged.
                If Busca_Rutinas_Texto = False Then
                    Busca_Rutinas_Texto = True 'Buscamos si se ha pedido una rutina de las pantallas
                    If Nombre.ToString = "!ULTENF" Then
                        TDat.Append(TextoText(Ultimo_Txt))
                    Else
                        Dim RT As String = Version7.Dato_Especial(Nombre.ToString, Last_Texto_Tecleado, Ultimo_Txt, Cambio_Formato_Texto, Pantalla, Fi1Frm, Fi2Frm, TitFrm, IdPantalla)
                        If Cambio_Formato_Texto = True Then
                            TDat.Append(RT)
                        Else
                            TDat.Append(Nombre.ToString)
                        End If
                    End If
                End If
                ' Unlike the @ branch, both ! and @ after a marker are re-queued, so back-to-back
                ' markers such as !N-1!N-2 are each resolved; any other terminator is copied
                ' literally.
                If i <= Len(Tira) Then
                    If Mid(Tira, i, 1) = "!" Or Mid(Tira, i, 1) = "@" Then
                        i = i - 1 'Si termina en! o en @ volvemos a posicionar al carácter para que pueda tratarlo en la siguiente vuelta
                    Else
                        TDat.Append(Mid(Tira, i, 1))
                    End If
                End If
            Else
                ' Characters outside markers are copied unchanged.
                TDat.Append(Mid(Tira, i, 1))
            End If
        Loop
        Return TDat.ToString
    End Function

End Class
