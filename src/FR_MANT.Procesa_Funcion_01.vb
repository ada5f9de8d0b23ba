' Interprets one named script function for the FR_MANT form and either returns a computed value or
' acts directly on the form's texts, buttons, labels, images, grids and shared variables. The
' caller passes the function name with its trailing equals sign and the parameter string.
' Parameters are split into pipe-separated fields read from index 1, and instruction lists are
' split into parts that go back through Procesa_Funcion one by one, so conditional functions nest
' inside each other. Cases that exit early return their own value. The rest end at Salir_Funcion
' and return the result of the last nested call, or an empty string.
Imports System.Drawing.Imaging
'Imports Interop.EpelOcx
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO.Ports
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Math
Imports Prinerex.FR_MANT
Imports MimeKit
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports System.ComponentModel
Imports Prinerex.FR_TEST

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' LParametros_Llamada appears only in warning messages, so it carries the whole call text for
    ''' display. Parametros is the text after the function name and is rewritten locally by some
    ''' cases, as CCOLOR-TXT does with !ULTENF. Funcion_Procesada is ByRef; it is set True on entry
    ''' and cleared only by the Case Else, which tells the caller that no case here recognised the
    ''' name.
    ''' </summary>
    Private Function Procesa_Funcion_01(ByVal LParametros_Llamada As String, ByVal Parametros As String, ByVal Funcion As String, ByRef Funcion_Procesada As Boolean) As String

        Dim LFuncion As String
        Dim LCadena As String
        Dim LInstruccion As String
        Dim LFic As String
        Dim LCampos() As String
        Dim LPartes() As String
        Dim LCampos1() As String
        Dim LTexto As String
        Dim LSiguiente, LFin_Campo As String
        Dim LLine, LLine1, LSocio, LProv, LFic_Aux As String
        Dim LCodigo As String = ""
        Dim LExiste_Texto As Boolean
        Dim LPos_Letra As Short
        Dim LPos_Grid As Short
        Dim LPos_Campo As Short
        Dim LPeso As Double
        Dim LPes, ANC, LARGO As Double
        Dim LTexto1 As MiTextbox
        Dim LBoton1 As MiButton
        Dim LLabel1 As MiLabel

        Funcion_Procesada = True

        ' LFuncion stays empty unless a case runs a nested instruction list, and it is the value
        ' returned at Salir_Funcion, so it ends up as the result of the last nested call.
        LFuncion = ""

        Select Case Funcion

            Case "ASIGNACION="

                '   FUN-ASIGNACION=      Asigna el valor de dos campos

                LCadena = Parametros

                ' Field references in the parameters are translated only when no !P-SERVIDOR or
                ' Comm_UCFGACC appears, when a ! or @ marker is present, and when the form is not
                ' U-CFG-ACC with a pending Comm_UCFGACC. In every other case the raw text goes on
                ' to Get_Campos.
                If InStr(LCadena, "!P-SERVIDOR") = 0 And InStr(LCadena, "Comm_UCFGACC") = 0 AndAlso (InStr(LCadena, "!") > 0 Or InStr(LCadena, "@") > 0) AndAlso Not (Pantalla = "U-CFG-ACC" And Comm_UCFGACC <> "") Then
                    LCadena = Traduce_Campos(LCadena, False)
                End If

                ' After the split, field 1 names the assignment target and field 2 holds the
                ' source expression that is evaluated further down.
                LCampos = Get_Campos(LCadena)

                ' Symbols marked with # in the source are resolved by Traduce_Simbolos, except
                ' when a company check made through Empresa holds and the parameters contain T-01.
                ' In that case the # text is left for Procesa_Funcion to handle.
                If InStr(LCampos(2), "#") > 0 Then
                    If Not (Empresa("DORVARIX") And InStr(Parametros, "T-01") > 0) Then
                        LCampos(2) = Traduce_Simbolos(LCampos(2), True)
                    End If
                End If

                ' Target names may carry # or @ markers. Stripping them gives the bare name used
                ' for every text lookup; for example, @PRECIO becomes PRECIO.
                LFic = Replace(Replace(LCampos(1), "#", ""), "@", "")

                If Existe_Texto(LFic) Then

                    LTexto1 = Texto(LFic)

                    ' While Copiando_Dt_Mk is set, a target that Es_Del_Fichero accepts is left
                    ' untouched and the function returns an empty string before anything is
                    ' evaluated.
                    If (Copiando_Dt_Mk AndAlso Es_Del_Fichero(LFic, "")) Then

                        Procesa_Funcion_01 = ""
                        Exit Function
                    End If

                    ' A text bound to a grid through Lis is not overwritten while Copiando_Dt_Mk
                    ' is set. It is also left alone while its grid is the one being edited and
                    ' Deshabilita_Cambio_Grid is on, so an edit in progress is not replaced.
                    If LTexto1.Lis <> "" Then
                        If (Gi(LTexto1.Lis) = Editando_NumGrid And Deshabilita_Cambio_Grid) Or
                        Copiando_Dt_Mk Then
                            Procesa_Funcion_01 = ""
                            Exit Function
                        End If
                    End If

                    ' On the U-CFG-ACC screen the ACCIONES text receives field 2 literally, so an
                    ' action script is stored as text instead of being run. Every other target
                    ' receives the result of evaluating field 2.
                    If LFic = "ACCIONES" And Pantalla = "U-CFG-ACC" Then
                        LCadena = LCampos(2)
                    Else
                        LCadena = Procesa_Funcion(LCampos(2))
                    End If

                    ' The evaluated value is unescaped only after evaluation. A literal pipe can
                    ' therefore travel inside the expression as [p] without being read as a field
                    ' separator.
                    LCadena = Replace(LCadena, "[p]", "|")

                    ' The trace is written only when debugging is on and the parameters contain a
                    ' nested FUN- call, so plain literal copies do not flood the debug output.
                    If Depura_Fic Then
                        If InStr(Parametros, "FUN-") > 0 Then
                            Depura("        Resultado de " & LCampos(2) & ":" & LCadena, False)
                        End If
                    End If

                    ' Overflow handling: non-numeric texts are cut to MaxLength with a warning.
                    ' Numeric texts are cut unless in exponent form, and the warning is dropped
                    ' when the cut value stays within 1 of the original.
                    If LTexto1.MaxLength > 0 And Len(LCadena) > LTexto1.MaxLength Then
                        Dim LNO_Truncar As Boolean
                        Dim LCadena_Aux As String
                        LNO_Truncar = True
                        LCadena_Aux = LCadena
                        If LTexto1.Tip = "N" Then
                            If IsNumeric(LCadena) Then
                                ' A number in exponent form is not cut at all. The difference test
                                ' below then finds the value unchanged, and no warning is shown.
                                If InStr(LCadena, "E") > 0 Then
                                    LNO_Truncar = False
                                Else
                                    LCadena = Mid(LCadena, 1, LTexto1.MaxLength)
                                End If
                                ' Worked example with MaxLength 5: 1.23456 is cut to 1.234, the
                                ' difference is below 1, and no warning appears. The value
                                ' 123456.7 is cut to 12345, the difference is 111111.7, and the
                                ' warning is shown.
                                If Math.Abs(Valor(LCadena_Aux) - Valor(LCadena)) < 1 Then
                                    LNO_Truncar = False
                                End If
                            End If
                        Else
                            LCadena = Mid(LCadena, 1, LTexto1.MaxLength)
                        End If
                        If LNO_Truncar Then
                            MsgBox("AVISO: El texto " & vbCr & LCadena_Aux & vbCr & " ha sido truncado por exceso de tamaño" _
                            & vbCr & "Texto de pantalla : " & LFic, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                            ' After the system-modal warning, focus goes back to the last focused
                            ' text when one is recorded, so typing resumes where the user was.
                            If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                        End If
                    End If

                    ' In search mode (Buscando) the value is stored raw so that search patterns
                    ' survive. Otherwise numeric texts are formatted by mk_edit with the text's
                    ' Formato, and date texts go through mk_fec.
                    If Not Buscando Then
                        If MTxt(ITxt(LFic)).Tip = "N" Then
                            If LCadena <> "no-valor" Then
                                LCadena = mk_edit(LTexto1.Formato, LCadena, False)
                            End If
                        End If
                        If MTxt(ITxt(LFic)).Tip = "F" Then
                            LCadena = mk_fec(LCadena)
                        End If
                    End If
                    ' The marker no-valor means "leave the target as it is". CALCULAPES returns it
                    ' when the weight is entered manually, so an assignment fed by that function
                    ' keeps the current text.
                    If LCadena <> "no-valor" Then
                        MTxt(ITxt(LFic)).Text = LCadena
                    End If

                    If Haciendo_Scr_Defecto Then
                        ' While default values are being applied, each assigned target name is
                        ' appended to a comma-separated list, for example PRECIO,CANTIDAD, which
                        ' records which linked texts changed.
                        Defecto_Enlazados_Cambiados = Defecto_Enlazados_Cambiados & LFic & ","
                    End If

                    ' When the dialog box is being refreshed and the target is bound to a grid
                    ' list, Estaba_En_Campo_Grid is raised for the code that handles grid fields.
                    If (Actualizando_Cuadro AndAlso Not Nada(MTxt(ITxt(LFic)).Lis, False)) Then
                        Estaba_En_Campo_Grid = True
                    End If

                ElseIf Mid(Parametros, 1, 3) = "!D-" Or Mid(Parametros, 1, 3) = "#D-" Then

                    '   Estamos asignando una variable comun definida como DATASET
                    Fila_Comun(Mid(Get_Campos(Parametros)(1), 4, 20)) = Procesa_Funcion(LCampos(2))

                ElseIf Mid(Parametros, 1, 3) = "!N-" Or Mid(Parametros, 1, 3) = "#N-" Then

                    '   Estamos asignando una variable comun definida como NUMERICA

                    Num_Comun(Val(Mid(Get_Campos(Parametros)(1), 4, 20))) = Valor(Procesa_Funcion(LCampos(2)))

                ElseIf Mid(Parametros, 1, 3) = "!T-" Or Mid(Parametros, 1, 3) = "#T-" Then

                    '   Estamos asignando una variable comun definida como TEXTO

                    Txt_Comun(Val(Mid(Get_Campos(Parametros)(1), 4, 20))) = Procesa_Funcion(LCampos(2))

                ElseIf Mid(Parametros, 1, 3) = "!L-" Or Mid(Parametros, 1, 3) = "#L-" Then

                    ' The !L- form writes into a column of the current row of a grid. The text
                    ' between the second and third dashes names the grid, and ___ selects the main
                    ' list. For !L-GR1-PRECIO|expr, the first loop collects GR1 and the second
                    ' collects PRECIO, stopping at the pipe. These !D-, !N-, !T-, !L- and !O-
                    ' branches are reached only when the target is not an existing text.
                    LCadena = ""

                    LFin_Campo = ""

                    ' Scanning starts at position 4 to skip the three-character !L- prefix.
                    LPos_Letra = 4

                    Do While Mid(Parametros, LPos_Letra, 1) <> "-"

                        LFin_Campo = LFin_Campo & Mid(Parametros, LPos_Letra, 1)

                        LPos_Letra = LPos_Letra + 1

                    Loop

                    ' ___ targets Lista and ListaDs. Any other grid name is resolved through Gi
                    ' and uses the Grid and GridDs arrays in the Else branch.
                    If LFin_Campo = "___" Then

                        LPos_Letra = LPos_Letra + 1

                        LInstruccion = ""

                        ' The column name ends at the first operator, quote, space or separator
                        ' character, or at the end of the parameters. Expression text that follows
                        ' the name is therefore never taken into it.
                        Do While LPos_Letra <= Len(Parametros) And InStr("*/()""\' ;,:-+|", Mid(Parametros, LPos_Letra, 1)) = 0

                            LInstruccion = LInstruccion & Mid(Parametros, LPos_Letra, 1)

                            LPos_Letra = LPos_Letra + 1

                        Loop

                        LExiste_Texto = False

                        LPos_Campo = 0

                        ' LPos_Campo counts column styles until the name matches, ignoring case.
                        ' The count becomes the column ordinal used to index the grid cell, so it
                        ' follows the order of GridColumnStyles and not the order of the table
                        ' columns.
                        For Each LDataGridColumnStyle As FormattableTextBoxColumn In Lista.TableStyles(0).GridColumnStyles

                            If UCase(LDataGridColumnStyle.MappingName) = UCase(LInstruccion) Then
                                LExiste_Texto = True
                                Exit For
                            End If
                            LPos_Campo = LPos_Campo + 1
                        Next

                        If LExiste_Texto Then

                            '   NOTA : SI EXISTEN REGISTROS

                            If ListaDs.Tables.Count > 0 AndAlso ListaDs.Tables(0).Rows.Count > 0 Then

                                ' The expression is evaluated once for the grid cell and once more
                                ' for the dataset row. Any side effect of the source expression
                                ' therefore happens twice.
                                Lista(Lista.CurrentCell.RowNumber, LPos_Campo) = Procesa_Funcion(LCampos(2))

                                ListaDs.Tables(0).Rows(Lista.CurrentCell.RowNumber)(LInstruccion) = Procesa_Funcion(LCampos(2))

                                ' AcceptChanges marks the edited row as unchanged, so the written
                                ' value is not left as a pending modification in the dataset.
                                ListaDs.Tables(0).AcceptChanges()

                                Dim LAac As String
                                ' The list's Aac action script runs after the value has been
                                ' written and committed, so it sees the new value.
                                LAac = Lista.Aac
                                If LAac <> "" Then Procesa_Acciones(LAac)

                            End If

                        End If

                    Else

                        ' For a named grid, the same column search and row write are made on the
                        ' Grid and GridDs entries selected by Gi of the collected name.
                        LPos_Grid = Gi(LFin_Campo)

                        LPos_Letra = LPos_Letra + 1

                        LInstruccion = ""

                        Do While LPos_Letra <= Len(Parametros) And InStr("*/()""\' ;,:-+|", Mid(Parametros, LPos_Letra, 1)) = 0

                            LInstruccion = LInstruccion & Mid(Parametros, LPos_Letra, 1)

                            LPos_Letra = LPos_Letra + 1

                        Loop

                        LExiste_Texto = False

                        LPos_Campo = 0
                        For Each LDataGridColumnStyle As FormattableTextBoxColumn In Grid(CType(LPos_Grid, Integer)).TableStyles(0).GridColumnStyles

                            If UCase(LDataGridColumnStyle.MappingName) = UCase(LInstruccion) Then
                                LExiste_Texto = True
                                Exit For
                            End If
                            LPos_Campo = LPos_Campo + 1
                        Next

                        If LExiste_Texto Then

                            '   NOTA : SI EXISTEN REGISTROS

                            If GridDs(CType(LPos_Grid, Integer)).Tables.Count > 0 AndAlso GridDs(CType(LPos_Grid, Integer)).Tables(0).Rows.Count > 0 Then

                                ' Any exception while writing the cell or the row is swallowed.
                                ' AcceptChanges and the grid's Aac actions still run after a
                                ' failed write.
                                Try
                                    Grid(CType(LPos_Grid, Integer))(Grid(CType(LPos_Grid, Integer)).CurrentCell.RowNumber, LPos_Campo) = Procesa_Funcion(LCampos(2))
                                    GridDs(CType(LPos_Grid, Integer)).Tables(0).Rows(Grid(CType(LPos_Grid, Integer)).CurrentCell.RowNumber)(LInstruccion) = Procesa_Funcion(LCampos(2))
                                Catch ex As Exception
                                End Try

                                GridDs(CType(LPos_Grid, Integer)).Tables(0).AcceptChanges()

                                Dim LAac As String
                                LAac = Grid(CType(LPos_Grid, Integer)).Aac
                                If LAac <> "" Then Procesa_Acciones(LAac)

                            End If

                        End If

                    End If

                ElseIf Mid(Parametros, 1, 3) = "!O-" Then

                    '   Estamos asignando una variable COMM_TXT

                    If Mid(Get_Campos(Parametros)(1), 4, 20) = "PAR1" Then Comm_Par1 = Procesa_Funcion(LCampos(2))
                    ' Each suffix from PAR1 to PAR5 after !O- sets its own Comm_Par variable from
                    ' the evaluated field 2. Any other suffix assigns nothing and raises no
                    ' warning.
                    If Mid(Get_Campos(Parametros)(1), 4, 20) = "PAR2" Then Comm_Par2 = Procesa_Funcion(LCampos(2))
                    If Mid(Get_Campos(Parametros)(1), 4, 20) = "PAR3" Then Comm_Par3 = Procesa_Funcion(LCampos(2))
                    If Mid(Get_Campos(Parametros)(1), 4, 20) = "PAR4" Then Comm_Par4 = Procesa_Funcion(LCampos(2))
                    If Mid(Get_Campos(Parametros)(1), 4, 20) = "PAR5" Then Comm_Par5 = Procesa_Funcion(LCampos(2))

                ElseIf Get_Campos(Parametros)(1) = "!ULTENF" Then

                    ' !ULTENF targets the last focused text. If that text no longer exists, the
                    ' assignment is skipped without any message.
                    If Existe_Texto(Ultimo_Txt) Then Texto(Ultimo_Txt).Text = Procesa_Funcion(LCampos(2))

                Else

                    ' While the screen's shared actions are being processed, an unknown target is
                    ' ignored quietly, and Comm_UCFGACC is not assigned either.
                    If Not Procesando_Comm_Pantalla_Acciones Then

                        ' Comm_UCFGACC receives field 2 literally, not evaluated, which matches
                        ' the U-CFG-ACC handling of ACCIONES above.
                        If Get_Campos(Parametros)(1) = "Comm_UCFGACC" Then
                            Comm_UCFGACC = LCampos(2)
                        Else
                            MsgBox("AVISO: No existe el texto destino de la asignación : " & LParametros_Llamada, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                            If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                        End If

                    End If

                End If

                Procesa_Funcion_01 = ""
                Exit Function

            ' CONDVALORS takes the form conditions|actions-if-true|actions-if-false. Every
            ' condition must hold for the true list to run, so the conditions are joined with AND.
            Case "CONDVALORS="

                '   FUN-CONDVALORS=      Condiciona el avance de linea de instrucciones

                LCadena = Traduce_Campos(Parametros, False)

                LCampos = Get_Campos(LCadena)

                ' The flag starts True, and the first failing condition clears it and leaves the
                ' loop.
                LExiste_Texto = True

                LPartes = Get_Partes(LCampos(1))

                ' Each part is a condition written as left|operator|right. Parts are read from
                ' index 1, in the same way as instruction lists elsewhere in this function.
                For LPos_Grid = 1 To LPartes.Length - 1

                    LCampos1 = Get_Campos(LPartes(LPos_Grid))

                    ' A condition with fewer than three fields stops the whole function with an
                    ' empty result. In development mode a warning naming the bad part is shown
                    ' first; otherwise the condition fails silently.
                    If UBound(LCampos1) < 3 Then
                        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                            MsgBox("AVISO: Número de campos inválido en " & LPartes(LPos_Grid), MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                            If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                            Procesa_Funcion_01 = ""
                            Exit Function
                        Else
                            Procesa_Funcion_01 = ""
                            Exit Function
                        End If
                    End If

                    ' A side that contains FUN- or BOT- is evaluated before comparing, so a
                    ' condition can compare the results of other functions.
                    If InStr(LCampos1(1), "FUN-") > 0 Or InStr(LCampos1(1), "BOT-") > 0 Then LCampos1(1) = Procesa_Funcion(LCampos1(1))
                    If InStr(LCampos1(3), "FUN-") > 0 Or InStr(LCampos1(3), "BOT-") > 0 Then LCampos1(3) = Procesa_Funcion(LCampos1(3))

                    ' The comparison is numeric when both sides are numeric, or when one side is
                    ' numeric and the other passes Nada. Otherwise the text comparisons further
                    ' down are used; for example, 5|>|3 compares numbers, while ABC|<|ABD compares
                    ' strings.
                    If (Nada(LCampos1(1), True) And isnumeric(LCampos1(3))) Or (Nada(LCampos1(3), True) And isnumeric(LCampos1(1))) Or (isnumeric(LCampos1(1)) And isnumeric(LCampos1(3))) Then

                        ' With =, a number compared with a non-empty side whose uppercased text
                        ' lies between A and Z fails at once, so text never equals a number
                        ' through Valor.
                        If Not isnumeric(LCampos1(3)) And Len(LCampos1(3)) > 0 And LCampos1(2) = "=" Then
                            If UCase(Mid(LCampos1(3), 1)) >= "A" And UCase(Mid(LCampos1(3), 1)) <= "Z" Then
                                LExiste_Texto = False
                                Exit For
                            End If
                        End If

                        If Not isnumeric(LCampos1(1)) And Len(LCampos1(1)) > 0 And LCampos1(2) = "=" Then
                            If UCase(Mid(LCampos1(1), 1)) >= "A" And UCase(Mid(LCampos1(1), 1)) <= "Z" Then
                                LExiste_Texto = False
                                Exit For
                            End If
                        End If

                        ' The numeric test supports =, <, >, <=, >= and <>. Any other operator
                        ' leaves the flag unchanged, so that condition counts as passed.
                        Select Case LCampos1(2)

                            Case "="

                                If Valor(Valor(LCampos1(1))) = Valor(LCampos1(3)) Then

                                Else
                                    LExiste_Texto = False
                                    Exit For

                                End If

                            Case "<"

                                If Valor(LCampos1(1)) < Valor(LCampos1(3)) Then

                                Else
                                    LExiste_Texto = False
                                    Exit For
                                End If

                            Case ">"

                                If Valor(LCampos1(1)) > Valor(LCampos1(3)) Then

                                Else
                                    LExiste_Texto = False
                                    Exit For
                                End If

                            Case "<="

                                If Valor(LCampos1(1)) <= Valor(LCampos1(3)) Then

                                Else
                                    LExiste_Texto = False
                                    Exit For
                                End If

                            Case ">="

                                If Valor(LCampos1(1)) >= Valor(LCampos1(3)) Then

                                Else
                                    LExiste_Texto = False
                                    Exit For
                                End If

                            Case "<>"

                                If Valor(LCampos1(1)) <> Valor(LCampos1(3)) Then

                                Else
                                    LExiste_Texto = False
                                    Exit For
                                End If

                        End Select

                        ' A numeric condition that passes skips the text comparison, which would
                        ' otherwise test the same pair a second time as strings.
                        Continue For

                    End If

                    ' The text branch handles only =, <, > and <>, comparing as strings. The
                    ' operators <= and >= fall through without affecting the result here.
                    Select Case LCampos1(2)

                        Case "="

                            If LCampos1(1) <> LCampos1(3) Then
                                LExiste_Texto = False
                                Exit For
                            End If

                        Case "<"

                            If LCampos1(1) >= LCampos1(3) Then
                                LExiste_Texto = False
                                Exit For
                            End If

                        Case ">"

                            If LCampos1(1) <= LCampos1(3) Then
                                LExiste_Texto = False
                                Exit For
                            End If

                        Case "<>"

                            If LCampos1(1) = LCampos1(3) Then
                                LExiste_Texto = False
                                Exit For
                            End If

                    End Select

                Next

                If LExiste_Texto Then
                    ' The action lists are taken from the untranslated Parametros. The field
                    ' translation applied to the conditions is therefore not applied to the
                    ' actions before they run.
                    LCampos = Get_Campos(Parametros)

                    ' The true list is field 2, so at least two fields are needed. Otherwise an
                    ' instruction error is shown and nothing runs.
                    If UBound(LCampos) < 2 Then
                        MsgBox("Error en la instrucción: " & Parametros, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                        GoTo Salir_Funcion
                    End If

                    LPartes = Get_Partes(LCampos(2))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                        ' Cancela_Bot lets a nested instruction stop the rest of the list. The
                        ' remaining parts are skipped and the function returns the last result.
                        If Cancela_Bot Then
                            GoTo Salir_Funcion
                        End If

                    Next LPos_Grid

                    GoTo Salir_Funcion
                Else
                    LCampos = Get_Campos(Parametros)

                    ' The false list is optional in form but required here: without a field 3 a
                    ' failed condition shows an instruction error instead of doing nothing.
                    If UBound(LCampos) > 2 Then
                        LPartes = Get_Partes(LCampos(3))

                        For LPos_Grid = 1 To LPartes.Length - 1

                            LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                            If Cancela_Bot Then
                                GoTo Salir_Funcion
                            End If

                        Next LPos_Grid
                        GoTo Salir_Funcion
                    Else
                        MsgBox("Error en la instrucción: " & Parametros, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                        GoTo Salir_Funcion

                    End If

                End If

            ' CALCULAFOR evaluates an arithmetic expression through Calcula after fields have been
            ' replaced by their values.
            Case "CALCULAFOR="

                '   FUN-CALCULAFOR=

                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And InStr(Parametros, "FUN-SELECCIONA") > 0 Then
                    ' In development mode a blocking notice is shown when FUN-SELECCIONA is nested
                    ' inside this function. The calculation still goes ahead after the notice.
                    MsgBox("AVISO IMPORTANTE: NO DEBE USARSE FUN-CALCULAFOR CON FUN-SELECCIONA " & vbCrLf & LParametros_Llamada, MsgBoxStyle.OkOnly)
                End If

                ' Functions are expanded by Traduce_Funciones only when FUN-EXTRAE or FUN-REEMPLAZ
                ' appear, and only after the fields have been translated, so those functions
                ' receive values and not field names.
                If InStr(Parametros, "FUN-EXTRAE") > 0 Or InStr(Parametros, "FUN-REEMPLAZ") > 0 Then
                    LCadena = Traduce_Funciones(Traduce_Campos(Parametros, False))
                Else
                    LCadena = Traduce_Campos(Parametros, False)
                End If
                Procesa_Funcion_01 = Calcula(LCadena)

                Exit Function

            Case "CCOLOR-TXT="

                '   FUN-CCOLOR-TXT=

                Parametros = Replace(Parametros, "!ULTENF", Ultimo_Txt)

                ' !ULTENF is replaced by the last focused text name before translation, which lets
                ' a script colour whichever text had focus.
                LCadena = Traduce_Campos(Parametros, False)

                LCampos = Get_Campos(LCadena)

                ' An empty first field usually comes from an empty Ultimo_Txt. It is logged and
                ' the function returns without touching colours.
                If LCampos(1) = "" Then
                    Depura("FUN-CCOLOR-TXT= parámetros en blanco. !ULTENF en blanco.", False)
                    Procesa_Funcion_01 = ""
                    Exit Function
                End If


                ' Fields come in triples of text name, back colour and fore colour. For example,
                ' PRECIO|ROJO|BLANCO gives one pass over fields 1, 2 and 3.
                For LPos_Grid = 1 To LCampos.Length - 1 Step 3

                    Texto(LCampos(LPos_Grid)).BackColor = MiColor(LCampos(LPos_Grid + 1), "TEXTO " & Texto(LCampos(LPos_Grid)).Nombre, Pantalla)
                    Texto(LCampos(LPos_Grid)).ForeColor = MiColor(LCampos(LPos_Grid + 2), "TEXTO " & Texto(LCampos(LPos_Grid)).Nombre, Pantalla)

                Next

            Case "COND-NUEVA="

                '   FUN-COND-NUEVA=COND-NUEVA|instrucciones ejecutadas cuando no existen registros

                LCampos = Get_Campos(Parametros)

                ' The first list runs when Grid_Insert reports true for the grid named in field 1.
                ' Otherwise the optional third field runs, and it is skipped when absent.
                If Grid_Insert(Gi(LCampos(1))) Then

                    LPartes = Get_Partes(LCampos(2))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid

                Else
                    If UBound(LCampos) < 3 Then GoTo Salir_Funcion
                    LPartes = Get_Partes(LCampos(3))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid

                End If

            Case "TOTAL--LIS="

                '   FUN-TOTAL--LIS=      Para totalizar los datos incluidos en la lista
                '                        (FUN-TOTAL--LIS=LISTA o KGS|CAMPO|CAMPO)

                LCampos = Get_Campos(Parametros)

                ' The fourth argument to Total_Ds starts at 2. It becomes Par("DEC") for a target
                ' text with Formato D, and 3 for Formato 3 or for target names starting with PES.
                LPeso = 2

                If Existe_Texto(LCampos(2)) Then
                    If Texto(LCampos(2)).Formato = "D" Then
                        LPeso = Par("DEC")
                    End If
                    If Texto(LCampos(2)).Formato = "3" Then
                        LPeso = 3
                    End If
                End If

                ' This name test comes after the Formato checks, so a PES-prefixed name always
                ' gets 3 even when its text uses Formato D.
                If LCampos(2) = "PESO" Or Mid(LCampos(2), 1, 3) = "PES" Then LPeso = 3

                ' Field 1 set to --- totals the main list's dataset. Any other value selects the
                ' grid dataset through Gi. Fields 2 and 3 are passed on unchanged.
                If LCampos(1) = "---" Then

                    '   NOTA : TOTAL DE LA LISTA

                    Procesa_Funcion_01 = Total_Ds(ListaDs, LCampos(2), LCampos(3), LPeso)

                Else

                    '   NOTA : TOTAL DE LISTA DE UN GRID

                    Procesa_Funcion_01 = Total_Ds(GridDs(CType(Gi(LCampos(1)), Integer)), LCampos(2), LCampos(3), LPeso)

                End If

                Exit Function

            Case "SIVALOR0-1="

                '   Va a ver si el valor de un campo es cero. I.E. PRESENCIAL

                LCadena = Traduce_Campos(Parametros, False)

                LCadena = Procesa_Funcion(LCadena)

                ' A zero value becomes the string 1, and any other value is returned as evaluated.
                ' For example, 0 gives 1 and 7 gives 7.
                If Valor(LCadena) = 0 Then
                    Procesa_Funcion_01 = "1"
                Else
                    Procesa_Funcion_01 = LCadena
                End If

                Exit Function

            Case "ACTUCUADRO="

                '   Actualiza los datos del cuadro

                Dim lopcion As New MiGroupBox
                Dim LButton As New MiRadioButton
                Dim LOpc As Short
                Dim lpos_tab As Short

                LCampos = Get_Campos(Parametros)

                ' The column caption in Cuadros locates the option group. Characters 1 and 2 give
                ' the tab number counted from 1, and characters 3 to 7 give the control index. A
                ' caption of 0207 selects control 7 on the second tab page.
                lpos_tab = Val(Mid(Cuadros.Columns(LCampos(1)).Caption, 1, 2))
                LOpc = Val(Mid(Cuadros.Columns(LCampos(1)).Caption, 3, 5))

                If lpos_tab > 0 Then
                    ' The control found at the stored index is used when it is a MiGroupBox. If
                    ' the index points elsewhere, the tab page is searched for a group box named
                    ' like field 1, and the function returns empty when none exists.
                    If InStr(Tab.TabPages(lpos_tab - 1).Controls(LOpc).GetType.ToString, "MiGroupBox") > 0 Then
                        lopcion = Tab.TabPages(lpos_tab - 1).Controls(LOpc)
                    Else
                        LExiste_Texto = False
                        If lpos_tab > 0 Then
                            For LPos_Grid = 0 To Tab.TabPages(lpos_tab - 1).Controls.Count - 1
                                If InStr(Tab.TabPages(lpos_tab - 1).Controls(LPos_Grid).GetType.ToString, "MiGroupBox") > 0 AndAlso Tab.TabPages(lpos_tab - 1).Controls(LPos_Grid).Name = LCampos(1) Then
                                    LOpc = LPos_Grid
                                    lopcion = Tab.TabPages(lpos_tab - 1).Controls(LOpc)
                                    LExiste_Texto = True
                                    Exit For
                                End If
                            Next
                        Else
                            For LPos_Grid = 0 To Me.Controls.Count - 1
                                If InStr(Me.Controls(LPos_Grid).GetType.ToString, "MiGroupBox") > 0 AndAlso Me.Controls(LPos_Grid).Name = LCampos(1) Then
                                    LOpc = LPos_Grid
                                    lopcion = Me.Controls(LOpc)
                                    LExiste_Texto = True
                                    Exit For
                                End If
                            Next
                        End If
                        If Not LExiste_Texto Then
                            Procesa_Funcion_01 = ""
                            Exit Function
                        End If
                    End If
                Else
                    ' With tab number 0 the control index is read from the form's own Controls
                    ' collection instead of a tab page.
                    lopcion = Me.Controls(LOpc)
                End If

                ' Field 2 names the text whose current value decides which radio button gets
                ' checked.
                LTexto1 = Texto(LCampos(2))

                LExiste_Texto = True

                ' On the M-TLV screen, a button whose name does not contain the text's name ends
                ' this pass and hands over to the wider search below.
                For Each LButton In lopcion.Controls

                    If InStr(LButton.Name, LTexto1.Name) = 0 And Pantalla = "M-TLV" Then
                        LExiste_Texto = False
                        Exit For
                    End If

                    ' Each checked button is first unchecked and its Des action script runs. Only
                    ' then is the button matching the text's value checked and its Act script run,
                    ' so leave actions always come before enter actions.
                    If LButton.Checked Then
                        LButton.Checked = False
                        If Not Nada(LButton.Des, False) Then Procesa_Acciones(LButton.Des)
                    End If

                    ' The value a button stands for is field 2 of the first instruction in its Act
                    ' script, and it is compared as a string with the text's current content.
                    LCadena = Get_Partes(LButton.Act)(1)

                    If Not LButton.Checked And Get_Campos(LCadena)(2) = LTexto1.Text Then

                        LButton.Checked = True
                        Procesa_Acciones(LButton.Act)

                    End If

                Next

                ' When the stored group was handled completely the function ends here. Otherwise
                ' every group box whose name contains the text's name is processed, on the form
                ' itself when there is no Tab, or on every tab page.
                If LExiste_Texto Then GoTo Salir_Funcion

                Dim LControl As Control

                If Tab Is Nothing Then
                    For Each LControl In Me.Controls

                        If InStr(LControl.GetType.ToString, "MiGroupBox") > 0 AndAlso InStr(LControl.Name, LTexto1.Name) <> 0 Then

                            For Each LButton In LControl.Controls

                                If LButton.Checked Then
                                    LButton.Checked = False
                                    If Not Nada(LButton.Des, False) Then Procesa_Acciones(LButton.Des)
                                End If

                                LCadena = Get_Partes(LButton.Act)(1)

                                If Not LButton.Checked And Get_Campos(LCadena)(2) = LTexto1.Text Then

                                    LButton.Checked = True
                                    Procesa_Acciones(LButton.Act)

                                End If

                            Next

                        End If
                    Next
                Else
                    Dim LTabPage As TabPage
                    For Each LTabPage In Tab.TabPages
                        For Each LControl In LTabPage.Controls

                            If InStr(LControl.GetType.ToString, "MiGroupBox") > 0 AndAlso InStr(LControl.Name, LTexto1.Name) <> 0 Then

                                For Each LButton In LControl.Controls

                                    If LButton.Checked Then
                                        LButton.Checked = False
                                        If Not Nada(LButton.Des, False) Then Procesa_Acciones(LButton.Des)
                                    End If

                                    LCadena = Get_Partes(LButton.Act)(1)

                                    If Not LButton.Checked And Get_Campos(LCadena)(2) = LTexto1.Text Then

                                        LButton.Checked = True
                                        Procesa_Acciones(LButton.Act)

                                    End If

                                Next

                            End If
                        Next
                    Next
                End If

            Case "SI-ES-PEST="

                '   Actua en un cuadro de la pestaña seleccionada

                LCampos = Get_Campos(Parametros)

                '   SI ES LA PESTAÑA ACTUAL, SIGUE :

                If Val(LCampos(1)) <> Tab_Act() + 1 Then GoTo Salir_Funcion

                ' This point is reached only when field 1, counted from 1, equals Tab_Act() plus
                ' one. For example, 2 matches when Tab_Act() returns 1.
                LPartes = Get_Partes(LCampos(2))

                For LPos_Grid = 1 To LPartes.Length - 1

                    LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                Next LPos_Grid

            Case "COND-ALTAS="

                '   Ejecuta unas instrucciones si está en altas y otras si no

                LCampos = Get_Campos(Parametros)

                ' Es_Alta selects field 1 as the list to run, and any other state runs field 2.
                If Es_Alta Then

                    LPartes = Get_Partes(LCampos(1))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid
                    GoTo Salir_Funcion
                Else

                    LPartes = Get_Partes(LCampos(2))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid

                End If

            Case "IMAVISIBLE="

                '   FUN-IMAVISIBLE=      Hace visibles|invisibles los imagenes de la pantalla
                '                        (FUN-IMAVISIBLE=IMAGEN1|SI|IMAGEN2|NO)
                '                        Nota: SI=Visible NO=Invisible

                LCampos = Get_Campos(Parametros)

                ' Fields are read as pairs of image index and SI or NO. The loop stops at UBound
                ' minus one, so a trailing name without a value is ignored; for example, 3|SI|5|NO
                ' shows image 3 and hides image 5.
                For LPos_Grid = 1 To UBound(LCampos) - 1 Step 2

                    If LCampos(LPos_Grid + 1) = "NO" Then
                        ' The image name is used as a numeric index into MIma. It is
                        ' bounds-checked and null-checked before use, so an out-of-range or empty
                        ' slot is skipped without error.
                        If UBound(MIma) >= CDbl(LCampos(LPos_Grid)) AndAlso MIma(LCampos(LPos_Grid)) IsNot Nothing Then MIma(LCampos(LPos_Grid)).Visible = False
                    End If

                    If LCampos(LPos_Grid + 1) = "SI" Then
                        If UBound(MIma) >= CDbl(LCampos(LPos_Grid)) AndAlso MIma(LCampos(LPos_Grid)) IsNot Nothing Then MIma(LCampos(LPos_Grid)).Visible = True
                    End If

                Next LPos_Grid

            Case "BOTVISIBLE="

                '   FUN-BOTVISIBLE=      Hace visibles|invisibles los botones de la pantalla
                '                        (FUN-BOTVISIBLE=BOTON1|SI|BOTON2|NO)
                '                        Nota: SI=Visible NO=Invisible

                LCampos = Get_Campos(Parametros)

                ' Fields are read as pairs of button name and SI or NO. A value other than SI or
                ' NO leaves the button as it is, and a missing button produces a warning while the
                ' remaining pairs are still processed.
                For LPos_Grid = 1 To UBound(LCampos) - 1 Step 2

                    If Existe_Boton(LCampos(LPos_Grid)) Then
                        LBoton1 = Boton(LCampos(LPos_Grid))
                        If LCampos(LPos_Grid + 1) = "NO" Then LBoton1.Visible = False
                        If LCampos(LPos_Grid + 1) = "SI" Then LBoton1.Visible = True
                    Else
                        MsgBox("No existe el botón " & LCampos(LPos_Grid), MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                    End If

                Next LPos_Grid

            Case "COND-MODIF="

                '   FUN-COND-MODIF=      ejecuta una condición si está en modificación

                LCampos = Get_Campos(Parametros)

                ' Es_Modi runs field 1. Any other state runs field 2.
                If Es_Modi Then

                    LPartes = Get_Partes(LCampos(1))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid
                    GoTo Salir_Funcion

                Else
                    LPartes = Get_Partes(LCampos(2))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid

                End If

            Case "ENABLE-TXT="

                '   FUN-ENABLE-TXT=      Habilita o deshabilita un texto de la pantalla
                '                        (FUN-ENABLE-TXT=NOMBRETEXTO|S) o (FUN-ENABLE-TXT=NOMBRETEXTO|N)

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))

                ' Both the text name and the flag are required. Otherwise a usage message is shown
                ' and nothing changes.
                If UBound(LCampos) < 2 Then
                    MsgBox("Uso : (FUN-ENABLE-TXT=TEXTO|S) o (FUN-ENABLE-TXT=TEXTO|N)")
                    GoTo Salir_Funcion
                End If

                ' S or SI makes the text editable and raises CambiadoEnable. Any other value,
                ' including an empty one, makes it read-only.
                If LCampos(2) = "S" Or LCampos(2) = "SI" Then

                    Texto(LCampos(1)).ReadOnly = False
                    Texto(LCampos(1)).CambiadoEnable = True

                Else

                    Texto(LCampos(1)).ReadOnly = True

                End If

                ' Color_Texto runs after either change so the text's colours match its new
                ' editable state.
                Color_Texto(Texto(LCampos(1)), False)

            Case "CALCULAPES="

                '   FUN-CALCULAPES=      Calcula el peso a partir de los datos de ancho, largo, alto y densidad
                '                        Número de cajas se lee del campo CAJD+fic ( de donde se ejecuta esta función )
                '                        COLOCADO AL PRINCIPIO DE LA INSTRUCCIÓN : FUN-CALCULAPES=

                If InStr(UCase(Parametros), "#P") > 0 Then
                    ' Any #P in the parameters, in either case, makes the result 0 at once, before
                    ' any translation.
                    Procesa_Funcion_01 = 0
                    Exit Function
                End If
                ' Functions are expanded before field references are translated, the reverse of
                ' the order used in CALCULAFOR.
                LCadena = Traduce_Campos(Traduce_Funciones(Parametros), False)

                LCampos = Get_Campos(LCadena)

                ' The field array is widened to index 21, so positions the caller omitted exist
                ' and compare equal to an empty string instead of raising an index error.
                ReDim Preserve LCampos(21)
                LPeso = 0

                ' LFin_Campo is the detail suffix produced by Set_Fic_Det. It is appended to PES
                ' to find the weight text used as a fallback further down.
                LFic = Set_Eor(Fic)
                LFin_Campo = Set_Fic_Det(Fic, LFic)

                ' When the PESMANUAL text is S the weight was entered by hand, and no-valor is
                ' returned so that an enclosing assignment keeps it.
                If TextoText("PESMANUAL") = "S" Then
                    Procesa_Funcion_01 = "no-valor"
                    Exit Function
                End If

                ' The simple path applies when Par("CALPES") is not MED and field 2 is empty, or
                ' when fields 8 to 10 are all zero. Measure-based formulas are used only
                ' otherwise.
                If (Par("CALPES") <> "MED" And LCampos(2) = "") Or
                    (Valor(LCampos(8)) = 0 And Valor(LCampos(9)) = 0 And Valor(LCampos(10)) = 0) Then

                    ' Weight is field 3 times field 4. For example, 10 and 2.5 give 25.
                    LPeso = Valor(LCampos(3)) * Valor(LCampos(4))

                    ' A zero field 4 falls back to the value already in the PES text with the
                    ' detail suffix.
                    If Valor(LCampos(4)) = 0 Then LPeso = Valor(TextoText("PES" & LFin_Campo))

                    ' With Par("CALPESAUT") set to S, a lot in field 13 and no unit value in field
                    ' 4, the ratio of weight to quantity is read from VI_XEYS for the article in
                    ' field 1 and that lot. The first row returned multiplies field 3.
                    If Par("CALPESAUT") = "S" And LCampos(13) <> "" And Valor(LCampos(4)) = 0 Then

                        Dim LQuery As String, LDTable As DataSet
                        LQuery = "SELECT ISNULL(PESO/CANTIDAD,0) FROM VI_XEYS WHERE EOR = 'R' AND SRE <> 'REGUL' AND SUBSTRING(DOC,1,2) IN ('AL', 'FA') AND ARTICULO = '" & Replace(LCampos(1), "'", "''") & "' AND " & "LOTE = '" & Replace(LCampos(13), "'", "''") & "' AND CANTIDAD <> 0 "
                        LDTable = Datos.Sel(LQuery, "", "", False, False, "", "", False)
                        If LDTable.Tables(0).Rows.Count > 0 Then
                            LPeso = Valor(LCampos(3)) * Valor(LDTable.Tables(0).Rows(0)(0))
                        End If
                    End If
                    ' Aquí hay articulos que se pesan y hay que apuntarlos en metros, segun si marcan la medida
                    If Empresa("TORREZO") AndAlso Mid(TextoText("MEDART"), 1, 1) = "M" Then
                        ' When a company check made through Empresa holds and MEDART starts with
                        ' M, Boton is called for METROS and the weight is then reread from the PES
                        ' text.
                        Boton("METROS")
                        LPeso = Valor(TextoText("PES" & LFin_Campo))
                    End If

                Else

                    ' Fields 5, 6 and 7 are passed through F_Redon with the value of field 11
                    ' before any formula uses them.
                    LCampos(5) = F_Redon(LCampos(5), Val(LCampos(11)), True)
                    LCampos(6) = F_Redon(LCampos(6), Val(LCampos(11)), True)
                    LCampos(7) = F_Redon(LCampos(7), Val(LCampos(11)), True)

                    ' Field 2 selects the formula, and one-digit codes match with or without a
                    ' leading zero. Codes 1 and 2 divide by Par("CONVM3") and Par("CONVM2"), and
                    ' codes 3 to 12 divide by Par("CONVML").
                    Select Case LCampos(2)

                        Case "1", "01"

                            ' Worked example: field 3 of 2 with fields 5, 6 and 7 of 3, 4 and 5
                            ' gives 120 divided by Par("CONVM3").
                            LPeso = Valor(LCampos(3)) * Valor(LCampos(5)) * Valor(LCampos(6)) * Valor(LCampos(7)) / Par("CONVM3")

                        Case "2", "02"

                            LPeso = Valor(LCampos(3)) * Valor(LCampos(5)) * Valor(LCampos(6)) / Par("CONVM2")

                        Case "3", "03"

                            LPeso = Valor(LCampos(3)) * Valor(LCampos(5)) / Par("CONVML")

                        Case "4", "04"

                            LPeso = Valor(LCampos(3)) * Valor(LCampos(6)) / Par("CONVML")

                        Case "5", "05"

                            LPeso = Valor(LCampos(3)) * 2 * Valor(LCampos(5)) / Par("CONVML")

                        Case "6", "06"

                            LPeso = Valor(LCampos(3)) * 2 * Valor(LCampos(6)) / Par("CONVML")

                        Case "7", "07"

                            LPeso = Valor(LCampos(3)) * (Valor(LCampos(5)) + Valor(LCampos(6))) / Par("CONVML")

                        Case "8", "08"

                            LPeso = Valor(LCampos(3)) * (2 * Valor(LCampos(5)) + Valor(LCampos(6))) / Par("CONVML")

                        Case "9", "09"

                            LPeso = Valor(LCampos(3)) * (Valor(LCampos(5)) + 2 * Valor(LCampos(6))) / Par("CONVML")

                        Case "10"

                            LPeso = Valor(LCampos(3)) * (2 * Valor(LCampos(5)) + 2 * Valor(LCampos(6))) / Par("CONVML")

                        Case "11"

                            '   Diámetro y altura=LAR*3+DIA*200 (cm)

                            ANC = Valor(Mid(LCampos(1), 2, 2))
                            ' For code 11 the two multipliers come from the article code in field
                            ' 1: characters 2 and 3 give ANC and characters 5 and 6 give LARGO. A
                            ' code of A05-10 gives ANC 5 and LARGO 10, so the weight is field 3
                            ' times (10 times field 5 plus 5 times field 6) divided by
                            ' Par("CONVML").
                            LARGO = Valor(Mid(LCampos(1), 5, 2))
                            LPeso = Valor(LCampos(3)) * (LARGO * Valor(LCampos(5)) + ANC * Valor(LCampos(6))) / Par("CONVML")

                        Case "12"

                            ' Code 12 starts from the same sum as code 10 and then adds a term
                            ' read from the article record.
                            LPeso = Valor(LCampos(3)) * (2 * Valor(LCampos(5)) + 2 * Valor(LCampos(6))) / Par("CONVML")

                            If Not Nada(LCampos(1), False) Then

                                ' The article's DIXART value adds field 3 times DIXART times 8,
                                ' divided by Par("CONVML"). A zero DIXART adds nothing.
                                If Datos.Existe_Art(LCampos(1)) Then
                                    Dim LQuery As String, LDTable As DataSet

                                    LQuery = "SELECT DIXART FROM ART WHERE CODART = '" & Replace(LCampos(1), "'", "''") & "'"
                                    LDTable = Datos.Sel(LQuery, "", "", False, False, "", "", False)

                                    ANC = Valor_00(LDTable.Tables(0).Rows(0)("DIXART"))
                                    If ANC <> 0 Then LPeso = LPeso + (Valor(LCampos(3)) * (ANC * 8 / Par("CONVML")))
                                End If

                            End If

                        Case Else

                            ' Unknown codes use the MEDART text. M2 multiplies two measures and
                            ' divides by Par("CONVM2"); anything else multiplies three measures
                            ' and divides by Par("CONVM3").
                            If TextoText("MEDART") = "M2" Then
                                LPeso = Valor(LCampos(3)) * Valor(LCampos(5)) * Valor(LCampos(6)) / Par("CONVM2")
                            Else
                                LPeso = Valor(LCampos(3)) * Valor(LCampos(5)) * Valor(LCampos(6)) * Valor(LCampos(7)) / Par("CONVM3")
                            End If


                    End Select

                End If

                ' A positive weight below a non-zero field 12 is raised to it. For example, 0.4
                ' with 1 in field 12 gives 1, while a weight of 0 stays 0.
                If LPeso < Val(LCampos(12)) And Val(LCampos(12)) <> 0 And LPeso > 0 Then LPeso = Val(LCampos(12))

                ' With Par("ETIQARTETX") at 1, a zero result falls back to the PES text. The
                ' weight is then returned converted to a string.
                If Par("ETIQARTETX") = "1" And LPeso = 0 Then
                    LPeso = Valor(TextoText("PES" & LFin_Campo))
                End If

                Procesa_Funcion_01 = LPeso

                Exit Function

            Case "ACC-ACETXT="

                '   FUN-ACC-ACETXT

                If Buscando Then GoTo Salir_Funcion

                ' Nothing happens in search mode. Otherwise the Ace action script of the text
                ' named in field 1 runs through Procesa_Acciones.
                LCadena = Traduce_Campos(Parametros, False)

                LCampos = Get_Campos(LCadena)

                Procesa_Acciones(Texto(LCampos(1)).Ace)

            Case "ACTU-LISTA="

                ' LISTA refreshes the main list through Aceptar. Any other value is a grid name
                ' whose grid is refreshed through Actualiza_Grid.
                If Parametros = "LISTA" Then

                    Aceptar("", "", "")
                    GoTo Salir_Funcion
                End If

                Actualiza_Grid(Gi(Parametros), True, "", True)

            Case "ASIGNACIOE="

                '   FUN-ASIGNACIOE=      Asigna el valor de dos campos

                LCadena = Traduce_Campos(Parametros, False)

                ' Unlike ASIGNACION, the whole parameter string is translated before splitting.
                ' There is also no length check, no no-valor marker and no grid-editing guard.
                LCampos = Get_Campos(LCadena)

                If Existe_Texto(LCampos(1)) Then

                    LTexto1 = Texto(LCampos(1))

                    ' A read-only target is skipped without a message, so this variant never
                    ' overwrites locked texts.
                    If LTexto1.ReadOnly Then GoTo Salir_Funcion

                    LCadena = Procesa_Funcion(LCampos(2))

                    ' In search mode the value is stored raw. Otherwise numeric and date texts are
                    ' formatted in the same way as in ASIGNACION.
                    If Not Buscando Then
                        If LTexto1.Tip = "N" Then
                            LCadena = mk_edit(LTexto1.Formato, LCadena, False)
                        End If
                        If LTexto1.Tip = "F" Then
                            LCadena = mk_fec(LCadena)
                        End If
                    End If
                    LTexto1.Text = LCadena

                    If Actualizando_Cuadro AndAlso Not Nada(LTexto1.Lis, False) Then
                        Estaba_En_Campo_Grid = True
                    End If

                Else

                    MsgBox("AVISO: Error en el texto destino de la asignación : " & LParametros_Llamada, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                    If Ultimo_Txt = "" Then GoTo Salir_Funcion
                    Texto(Ultimo_Txt).Focus()

                End If

            Case "ENABLE-BOT="

                '   FUN-ENABLE-BOT=      Habilita o deshabilita un botón de la pantalla
                '                        (FUN-ENABLE-BOT=NOMBREBOTON|S) o (FUN-ENABLE-BOT=NOMBREBOTON|N)

                LCadena = Traduce_Campos(Parametros, False)

                LCampos = Get_Campos(LCadena)

                ' Only exactly S enables the button. Any other value, SI included, disables it,
                ' which differs from ENABLE-TXT.
                If LCampos(2) = "S" Then

                    Boton(LCampos(1)).Enabled = True

                Else

                    Boton(LCampos(1)).Enabled = False

                End If

            Case "BOTONTEXTO="

                '   FUN-BOTONTEXTO=      Devuelve el texto del botón
                '                        (FUN-BOTONTEXTO=BOTON)

                LCampos = Get_Campos(Parametros)

                ' The button's caption is returned as the function result. Field 1 is used without
                ' translation.
                Procesa_Funcion_01 = Boton(LCampos(1)).Text

                Exit Function

            Case "TEXTOBOTON="

                '   FUN-TEXTOBOTON=      Pone un texto al botón
                '                        (FUN-TEXTOBOTON=BOTON|TEXTO)

                LCampos = Get_Campos(Parametros)

                ' Only the new caption in field 2 is translated, and the button name in field 1 is
                ' used as written.
                Boton(LCampos(1)).Text = Traduce_Campos(LCampos(2), False)

            Case "COND-VITXT="

                '   FUN-COND-VITXT=      Condiciona la visibilidad de un texto

                LCampos = Get_Campos(Parametros)

                ' For CAJDPC, when Tab.SelectedIndex is not zero, the function returns empty
                ' before any tab switch or visibility test.
                If LCampos(1) = "CAJDPC" And Tab.SelectedIndex Then
                    Procesa_Funcion_01 = ""
                    Exit Function
                End If
                ' When the text sits on a tab other than the current one, that tab is selected
                ' first. Campos_Tab counts from 1, and 0 means the text is not on a tab. In
                ' WinForms, Visible reads False for a control whose parent page is hidden, so
                ' without the switch the test below would see the page instead of the text.
                If Tabs > 0 AndAlso (Tab_Act() <> Campos_Tab(Texto(LCampos(1)).Caption) - 1 _
             And Campos_Tab(Texto(LCampos(1)).Caption) <> 0) Then
                    Tab.SelectedIndex = Campos_Tab(Texto(LCampos(1)).Caption) - 1
                End If

                ' A visible text runs the list in field 2 and a hidden one runs field 3.
                If Texto(LCampos(1)).Visible Then
                    LPartes = Get_Partes(LCampos(2))
                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid
                    GoTo Salir_Funcion
                Else
                    LPartes = Get_Partes(LCampos(3))
                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid
                End If

            Case "CARGATECLA="

                '   FUN-CARGATECLA=      Carga los labels de la teclas de función

                LCampos = Get_Campos(Parametros)

                ' Fields are pairs of column name and caption written into Teclas. An unpaired
                ' trailing name is ignored.
                For LPos_Grid = 1 To UBound(LCampos) - 1 Step 2
                    Teclas.Columns(LCampos(LPos_Grid)).Caption = LCampos(LPos_Grid + 1)
                Next LPos_Grid

            ' Parametros is used directly as the button name, without translation or splitting.
            ' ACTIVA-BOT below follows the same rule.
            Case "DESACT-BOT="

                '   FUN-DESACT-BOT=      Desactiva el botón indicado

                Boton(Parametros).Enabled = False

            Case "CAMPO-MODI="

                '   FUN-CAMPO-MODI=      Ejecuta unas instrucciones si el campo ha sido modificado y otras si no

                LCadena = Traduce_Campos(Parametros, False)

                LCampos = Get_Campos(LCadena)

                ' Parentheses around the field name are removed before the lookup, so (PRECIO) and
                ' PRECIO find the same column.
                LCampos(1) = Replace(LCampos(1), "(", "")
                LCampos(1) = Replace(LCampos(1), ")", "")

                ' The caption of the column in Campos is the key Campos_Mod checks, and Campos_Mod
                ' decides whether the field counts as modified.
                If Campos_Mod(Campos.Columns(LCampos(1)).Caption) Then
                    LExiste_Texto = True
                Else
                    LExiste_Texto = False
                End If

                If LExiste_Texto Then
                    ' The lists are taken from the untranslated parameters, in the same way as in
                    ' CONDVALORS. The modified list is field 2 and the unmodified list is field 3;
                    ' each missing list produces an instruction error.
                    LCampos = Get_Campos(Parametros)

                    If UBound(LCampos) < 2 Then
                        MsgBox("Error en la instrucción: " & Parametros, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                        GoTo Salir_Funcion
                    End If
                    LPartes = Get_Partes(LCampos(2))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid

                    GoTo Salir_Funcion

                Else
                    LCampos = Get_Campos(Parametros)

                    If UBound(LCampos) > 2 Then
                        LPartes = Get_Partes(LCampos(3))

                        For LPos_Grid = 1 To LPartes.Length - 1

                            LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                        Next LPos_Grid
                        GoTo Salir_Funcion
                    Else
                        MsgBox("Error en la instrucción: " & Parametros, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                        GoTo Salir_Funcion

                    End If

                End If

            Case "ACTIVA-BOT="

                '   FUN-ACTIVA-BOT=      Activa el botón indicado

                Boton(Parametros).Enabled = True

            Case "LBLVISIBLE="

                '   FUN-LBLVISIBLE=      Cambia la visibilidad de los labels de la pantalla
                '                        (FUN-LBLVISIBLE=LABEL1|SI|LABEL2|NO)
                '                        Nota: SI=Visible NO=Invisible

                LCampos = Get_Campos(Parametros)

                ' Fields are read as pairs of label name and SI or NO, and values other than SI or
                ' NO leave the label unchanged.
                For LPos_Grid = 1 To UBound(LCampos) - 1 Step 2

                    LLabel1 = CType(Label(LCampos(LPos_Grid)), MiLabel)

                    If LCampos(LPos_Grid + 1) = "NO" Then
                        LLabel1.Visible = False
                    End If

                    If LCampos(LPos_Grid + 1) = "SI" Then
                        ' LBLTIPENL is shown only when Accesos_Varios contains USATIPO1=S. Hiding
                        ' it is always allowed.
                        If LLabel1.Nombre <> "LBLTIPENL" OrElse InStr(Accesos_Varios, "USATIPO1=S") <> 0 Then
                            LLabel1.Visible = True
                        End If
                    End If

                Next LPos_Grid

            Case "COND-MO-AL="

                '   FUN-COND-MO-AL=      ejecuta una condición si está en modificación o en altas

                LCampos = Get_Campos(Parametros)

                ' Field 1 runs in insert or modify mode. In any other mode field 2 runs, and it is
                ' skipped when absent.
                If Es_Alta Or Es_Modi Then
                    LPartes = Get_Partes(LCampos(1))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid

                    GoTo Salir_Funcion
                Else

                    If UBound(LCampos) <= 1 Then GoTo Salir_Funcion
                    LPartes = Get_Partes(LCampos(2))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid
                End If

            Case "TXTVISIBLE="

                '   FUN-TXTVISIBLE=      Hace visibles|invisibles los textos de la pantalla
                '                        (FUN-TXTVISIBLE=TEXTO1|SI|TEXTO2|NO)
                '                        Nota: SI=Visible NO=Invisible

                LCampos = Get_Campos(Parametros)

                For LPos_Grid = 1 To UBound(LCampos) - 1 Step 2

                    LTexto1 = Texto(LCampos(LPos_Grid))

                    If LCampos(LPos_Grid + 1) = "NO" Then
                        ' A date text carries a companion button named C_ plus its Nombre, and
                        ' that button is shown or hidden together with the text.
                        If LTexto1.Tip = "F" AndAlso Existe_Boton("C_" & LTexto1.Nombre) Then
                            Boton("C_" & LTexto1.Nombre).Visible = False
                        End If
                        LTexto1.Visible = False
                    End If

                    If LCampos(LPos_Grid + 1) = "SI" Then
                        If LTexto1.Tip = "F" AndAlso Existe_Boton("C_" & LTexto1.Nombre) Then
                            Boton("C_" & LTexto1.Nombre).Visible = True
                        End If
                        ' TIPENL follows the same USATIPO1=S rule as its label.
                        If LTexto1.Nombre <> "TIPENL" OrElse InStr(Accesos_Varios, "USATIPO1=S") <> 0 Then
                            LTexto1.Visible = True
                        End If
                    End If
                Next LPos_Grid

            Case "CONDVALORO="

                '   FUN-CONDVALORO=      Condiciona el avance de linea de instrucciones

                LCadena = Traduce_Campos(Parametros, False)

                LCampos = Get_Campos(LCadena)

                ' CONDVALORO has the same layout as CONDVALORS but joins the conditions with OR.
                ' The flag starts False, and the first condition that holds sets it and ends the
                ' loop.
                LExiste_Texto = False

                LPartes = Get_Partes(LCampos(1))

                For LPos_Grid = 1 To LPartes.Length - 1

                    LCampos1 = Get_Campos(LPartes(LPos_Grid))

                    If UBound(LCampos1) < 3 Then
                        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                            MsgBox("AVISO: Número de campos inválido en " & LPartes(LPos_Grid), MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                            If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                            Procesa_Funcion_01 = ""
                            Exit Function
                        Else
                            Procesa_Funcion_01 = ""
                            Exit Function
                        End If
                    End If

                    ' A left side containing FUN-CARGATECLA is compared as written and not
                    ' evaluated. Other FUN- or BOT- sides are evaluated first.
                    If (InStr(LCampos1(1), "FUN-") > 0 Or InStr(LCampos1(1), "BOT-") > 0) _
                And InStr(LCampos1(1), "FUN-CARGATECLA") = 0 Then LCampos1(1) = Procesa_Funcion(LCampos1(1))
                    If InStr(LCampos1(3), "FUN-") > 0 Or InStr(LCampos1(3), "BOT-") > 0 Then LCampos1(3) = Procesa_Funcion(LCampos1(3))

                    ' The numeric branch handles only =, <, > and <>, and it has no letter check
                    ' on =. A numeric condition that fails moves on to the next condition without
                    ' trying text comparison.
                    If (Nada(LCampos1(1), True) And isnumeric(LCampos1(3))) Or (Nada(LCampos1(3), True) And isnumeric(LCampos1(1))) Or (isnumeric(LCampos1(1)) And isnumeric(LCampos1(3))) Then

                        Select Case LCampos1(2)

                            Case "="

                                If Valor(Valor(LCampos1(1))) = Valor(LCampos1(3)) Then
                                    LExiste_Texto = True
                                    Exit For

                                End If

                            Case "<"

                                If Valor(LCampos1(1)) < Valor(LCampos1(3)) Then
                                    LExiste_Texto = True
                                    Exit For
                                End If

                            Case ">"

                                If Valor(LCampos1(1)) > Valor(LCampos1(3)) Then
                                    LExiste_Texto = True
                                    Exit For
                                End If

                            Case "<>"

                                If Valor(LCampos1(1)) <> Valor(LCampos1(3)) Then
                                    LExiste_Texto = True
                                    Exit For
                                End If

                        End Select

                        Continue For

                    End If

                    ' The text comparisons are string comparisons for the same four operators. Any
                    ' other operator never makes the condition hold.
                    Select Case LCampos1(2)

                        Case "="

                            If LCampos1(1) = LCampos1(3) Then
                                LExiste_Texto = True
                                Exit For
                            End If

                        Case "<"

                            If LCampos1(1) < LCampos1(3) Then
                                LExiste_Texto = True
                                Exit For
                            End If

                        Case ">"

                            If LCampos1(1) > LCampos1(3) Then
                                LExiste_Texto = True
                                Exit For
                            End If

                        Case "<>"

                            If LCampos1(1) <> LCampos1(3) Then
                                LExiste_Texto = True

                                Exit For
                            End If

                    End Select

                Next

                ' The lists run exactly as in CONDVALORS, except that Cancela_Bot is not checked
                ' between parts.
                If LExiste_Texto Then
                    LCampos = Get_Campos(Parametros)

                    If UBound(LCampos) < 2 Then
                        MsgBox("Error en la instrucción: " & Parametros, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                        GoTo Salir_Funcion
                    End If

                    LPartes = Get_Partes(LCampos(2))

                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid
                    GoTo Salir_Funcion
                Else
                    LCampos = Get_Campos(Parametros)

                    If UBound(LCampos) > 2 Then
                        LPartes = Get_Partes(LCampos(3))

                        For LPos_Grid = 1 To LPartes.Length - 1

                            LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                        Next LPos_Grid
                        GoTo Salir_Funcion
                    Else
                        MsgBox("Error en la instrucción: " & Parametros, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                        GoTo Salir_Funcion

                    End If

                End If

            Case "COND-EDITA="

                '   FUN-COND-EDITA=      ejecuta las instrucciones si está editando el grid indicado

                LCampos = Get_Campos(Parametros)

                ' The list in field 2 runs only when Gi of field 1 matches Editando_NumGrid. No
                ' alternative list exists.
                If Not Editando_NumGrid = Gi(LCampos(1)) Then GoTo Salir_Funcion

                LPartes = Get_Partes(LCampos(2))

                For LPos_Grid = 1 To LPartes.Length - 1

                    Procesa_Funcion(LPartes(LPos_Grid))

                Next LPos_Grid

                GoTo Salir_Funcion

            Case "COND-ENTXT="

                '   FUN-COND-ENTXT=      ejecuta unas instrucciones si el texto es editable y otras si no

                LCampos = Get_Campos(Parametros)

                ' !ULTENF stands for the last focused text. A name that does not exist returns
                ' empty without running either list.
                If LCampos(1) = "!ULTENF" Then LCampos(1) = Ultimo_Txt

                If Not Existe_Texto(LCampos(1)) Then

                    Procesa_Funcion_01 = ""

                    Exit Function

                Else
                    ' An editable text runs field 2 and a read-only one runs field 3.
                    If Not Texto(LCampos(1)).ReadOnly Then

                        LPartes = Get_Partes(LCampos(2))
                        For LPos_Grid = 1 To LPartes.Length - 1

                            LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                        Next LPos_Grid
                        GoTo Salir_Funcion

                    Else
                        LPartes = Get_Partes(LCampos(3))
                        For LPos_Grid = 1 To LPartes.Length - 1

                            LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                        Next LPos_Grid

                        GoTo Salir_Funcion
                    End If
                End If

            Case "BUSCAR-ART="

                '   FUN-BUSCAR-ART=      va a buscar el artículo

                LCampos = Get_Campos(Parametros)

                ' The first two fields name the code text and the description text. Their names
                ' are kept in LLine and LLine1 before translation replaces the fields with values.
                LTexto1 = Texto(LCampos(1))

                LLine = LCampos(1)
                LLine1 = LCampos(2)

                ' Field 6 is optional and is passed to Buscar_Art as LSiguiente, or as an empty
                ' string when absent.
                If UBound(LCampos) >= 6 Then
                    LSiguiente = LCampos(6)
                Else
                    LSiguiente = ""
                End If

                ' The code is uppercased in place, and only when it changes, to avoid rewriting a
                ' text that is already uppercase.
                If LTexto1.Text <> UCase(LTexto1.Text) Then
                    LTexto1.Text = UCase(LTexto1.Text)
                End If

                ' A leading sign sets a quantity multiplier instead of searching. On screens
                ' outside the listed group that have a WCAN text, +5 stores 5 and -3 stores -3 in
                ' WCAN, the code text is cleared and refocused, and the function returns empty.
                If Mid(LTexto1.Text, 1, 1) = "+" Or Mid(LTexto1.Text, 1, 1) = "-" And Par("CODGUION") <> "S" Then
                    If Existe_Texto("WCAN") And InStr("M-CRP,M-CPP,M-CAP,M-CFP", Pantalla) = 0 Then   ' La instrucción del control anterior la ponia a ++ para resetearla y la busqueda de prv descontaba
                        If IsNumeric(Mid(LTexto1.Text, 2, Len(LTexto1.Text))) And Mid(LTexto1.Text, 1, 2) <> "++" Then   ' Para controlar el numero (0010-0001-1750)
                            If Valor(Replace(LTexto1.Text, ".", ",")) < 999 Then   ' Para controlar el numero (0010-0001-1750)
                                Ha_Enfocado_Txt_En_Txt_Acd = True
                                ' Dots are turned into commas before Valor reads the number. The
                                ' value must be below 999 to be accepted as a multiplier.
                                Texto("WCAN").Text = Valor(Replace(LTexto1.Text, ".", ","))
                                LTexto1.Text = ""
                                LTexto1.Focus()
                                Procesa_Funcion_01 = ""
                                Exit Function
                            End If
                        End If
                    End If
                End If

                ' A code starting with 11111001 stores the value of characters 9 to 12 in WCAN
                ' when they are numeric, then clears and refocuses the code text.
                If Mid(LTexto1.Text, 1, 8) = "11111001" Then   ' Para controlar el numero (0010-0001-1750)
                    If Existe_Texto("WCAN") Then ' La instrucción del control anterior la ponia a ++ para resetearla y la busqueda de prv descontaba
                        If IsNumeric(Mid(LTexto1.Text, 9, 4)) Then ' Para controlar el numero (0010-0001-1750)
                            Ha_Enfocado_Txt_En_Txt_Acd = True
                            Texto("WCAN").Text = Valor(Mid(LTexto1.Text, 9, 4))
                            LTexto1.Text = ""
                            LTexto1.Focus()
                            Procesa_Funcion_01 = ""
                            Exit Function
                        End If
                    End If
                End If

                If Mid(LTexto1.Text, 1, 8) = "11111002" Then   ' Para controlar el numero (0010-0001-1750)
                    ' EMITIRLO YA CONTABILIZADO
                    If Existe_Texto("WCAN") Then ' La instrucción del control anterior la ponia a ++ para resetearla y la busqueda de prv descontaba
                        If IsNumeric(Mid(LTexto1.Text, 9, 4)) Then ' Para controlar el numero (0010-0001-1750)
                            Ha_Enfocado_Txt_En_Txt_Acd = True
                            ' The 11111002 prefix works in the same way but stores the value
                            ' negated.
                            Texto("WCAN").Text = -Valor(Mid(LTexto1.Text, 9, 4))
                            LTexto1.Text = ""
                            LTexto1.Focus()
                            Procesa_Funcion_01 = ""
                            Exit Function
                        End If
                    End If
                End If

                '   Código de socio
                If Len(Par("SOCIO01")) > 0 Then

                    ' With a five-character Par("SOCIO01"), the first five characters of the code
                    ' must match, and characters 6 to 12 go to the CLI text of the current file.
                    If Len(Par("SOCIO01")) = 5 Then

                        If Mid(LTexto1.Text, 1, 5) = Mid(Par("SOCIO01"), 1, 5) AndAlso Existe_Texto("CLI" & Fic) Then
                            Texto("CLI" & Fic).Text = Mid(LTexto1.Text, 6, 7)
                            LSocio = LTexto1.Text
                            Texto(LLine).Text = "-"
                            Haz_Enlazas(Texto(LLine), True, False)
                            Texto(LLine1).Text = "TARJETA SOCIO : " & LSocio
                            ' After the client is set, the code text holds a dash and linked texts
                            ' are refreshed. The description shows the scanned card, and a Down
                            ' key press moves on to the next input.
                            SendKeys.Send("{DOWN}")
                            Procesa_Funcion_01 = ""
                            Exit Function
                        End If

                    ElseIf Mid(LTexto1.Text, 1, 3) = Mid(Par("SOCIO01"), 1, 3) AndAlso Existe_Texto("CLI" & Fic) Then
                        ' With any other non-empty length, only the first three characters are
                        ' compared, and characters 4 to 8 become the client. For example, prefix
                        ' 777 and code 77712345 give client 12345.
                        Texto("CLI" & Fic).Text = Mid(LTexto1.Text, 4, 5)
                        LSocio = LTexto1.Text
                        Texto(LLine).Text = "-"
                        Haz_Enlazas(Texto(LLine), True, False)
                        Texto(LLine1).Text = "TARJETA SOCIO : " & LSocio
                        SendKeys.Send("{DOWN}")
                        Procesa_Funcion_01 = ""
                        Exit Function
                    End If
                End If

                ' From here LCampos holds translated values, after Pon_Barras and
                ' Quita_Barras_Campos have been applied around the split. Field 1 is therefore the
                ' scanned code and no longer the text name.
                LCadena = Traduce_Campos(Parametros, False)

                Pon_Barras(LCadena)

                LCampos = Get_Campos(LCadena)

                Quita_Barras_Campos(LCampos)

                LTexto = ""

                LExiste_Texto = False

                If Par("LOT") = "S" And Pantalla <> "M-ETX" And Par("LOTPUNT") <> "N" Then

                    ' With lots enabled, a code split by Get_Campos_Punto into at least two parts
                    ' is read as article, lot and optionally a quantity or weight.
                    LPartes = Get_Campos_Punto(LCampos(1))
                    If UBound(LPartes) >= 2 Then
                        LFic = Replace(Replace(LLine, "#", ""), "@", "")
                        If Existe_Texto("LOT" & Mid(LFic, 4, 3)) Then
                            ' The lot suffix comes from characters 4 to 6 of the bare code text
                            ' name. For example, CODDAC gives DAC, so the lot goes to LOTDAC, and
                            ' WLOT is set to MAN.
                            Texto("LOT" & Mid(LFic, 4, 3)).Text = LPartes(2)
                            If Existe_Texto("WLOT") Then
                                Texto("WLOT").Text = "MAN"
                            End If
                        End If

                        If UBound(LPartes) >= 3 Then
                            If Empresa("NORBEFEN") Or Empresa("DALLETRO") Then
                                If Existe_Texto("CAN" & Mid(LFic, 4, 3)) Then
                                    Texto("CAN" & Mid(LFic, 4, 3)).Text = Valor(LPartes(3))
                                End If
                            Else
                                If Existe_Texto("PES" & Mid(LFic, 4, 3)) Then
                                    ' The third part becomes the quantity for some companies,
                                    ' selected through Empresa. For all others it becomes the
                                    ' weight divided by 1000; for example, 2500 gives 2.5.
                                    Texto("PES" & Mid(LFic, 4, 3)).Text = Valor(LPartes(3)) / 1000
                                End If
                            End If
                        End If

                        ' An empty quantity is filled from ARA for that article and lot. The stock
                        ' figure is used when the weight text equals a non-zero PESARA. Otherwise
                        ' the quantity is 1 when stock is non-zero and 0 when it is zero or when
                        ' no row exists.
                        If Existe_Texto("CAN" & Mid(LFic, 4, 3)) AndAlso Nada(Texto("CAN" & Mid(LFic, 4, 3)).Text, True) Then
                            Dim LQuery As String, LDTable As DataSet

                            LQuery = "SELECT ISNULL(ENTARA-SALARA,0), PESARA FROM ARA WHERE ARTARA = '" & Replace(LPartes(1), "'", "''") & "' AND LOTARA = '" & Replace(LPartes(2), "'", "''") & "'"
                            LDTable = Datos.Sel(LQuery, "", "", False, False, "", "", False)
                            If LDTable.Tables(0).Rows.Count > 0 Then
                                If Valor(TextoText("PES" & Mid(LFic, 4, 3))) = LDTable.Tables(0).Rows(0)("PESARA") And LDTable.Tables(0).Rows(0)("PESARA") <> 0 Then
                                    LPeso = LDTable.Tables(0).Rows(0)(0)
                                Else
                                    If LDTable.Tables(0).Rows(0)(0) <> 0 Then
                                        LPeso = 1
                                    Else
                                        LPeso = 0
                                    End If
                                End If
                            Else
                                LPeso = 0
                            End If
                            Texto("CAN" & Mid(LFic, 4, 3)).Text = LPeso
                            LDTable.Clear()
                            LDTable = Nothing
                        End If

                        ' The code is reduced to the article part, and the flag is set so that the
                        ' code text is rewritten further down even when the search returns the
                        ' same code.
                        LCampos(1) = LPartes(1)
                        LExiste_Texto = True

                    End If

                End If

                If Es_Ean13(LCampos(1)) Then

                    LTexto = ""

                    ' A 12-character code gets a leading zero so that it is read as a 13-digit
                    ' EAN.
                    If Len(LCampos(1)) = 12 Then
                        LCampos(1) = "0" & LCampos(1)
                    End If

                    ' Articulo_Ean13_Campos sets LCodigo, LTexto, LPeso and LExiste_Texto. The
                    ' lot, weight and article code applied below are read from them.
                    Articulo_Ean13_Campos(LCampos(1), LCodigo, LTexto, LPeso, LExiste_Texto)

                    If LExiste_Texto Then

                        LFic = Replace(Replace(LLine, "#", ""), "@", "")
                        If Existe_Texto("LOT" & Mid(LFic, 4, 3)) And LTexto <> "" Then
                            Texto("LOT" & Mid(LFic, 4, 3)).Text = LTexto
                            If Existe_Texto("WLOT") Then
                                Texto("WLOT").Text = "MAN"
                            End If
                        End If

                        If Existe_Texto("PES" & Mid(LFic, 4, 3)) And LPeso <> 0 Then
                            Texto("PES" & Mid(LFic, 4, 3)).Text = LPeso
                        End If

                        ' When an article code was found it replaces the scanned value and is
                        ' written to the COD text. On U-PED-PREF that text is cleared again, and
                        ' lines are loaded through FUN-LINDPCFRUT instead.
                        If LCodigo <> "" Then

                            LCampos(1) = LCodigo

                            Texto("COD" & Mid(LFic, 4, 3)).Text = LCampos(1)

                            '   SI ES UN PEDIDO A PREFACTURAS, SE AUTOLAN CON EL APARTADO DE LINEAS PC DE LA FACTURA

                            If Pantalla = "U-PED-PREF" Then
                                No_Enfoque1 = True
                                Texto("COD" & Mid(LFic, 4, 3)).Text = ""
                                Procesa_Funcion("(FUN-LINDPCFRUT=@DOCCPC|@TIPCPC|@NUMCPC)")
                            End If

                        ElseIf Mid(LCampos(1), 1, 2) = "28" Then

                            ' With no article code and a code starting with 28, focus moves to the
                            ' COD text. On U-PED-PREF, lines are loaded through FUN-LINDPCFRUT and
                            ' the function returns.
                            No_Enfoque1 = True

                            Texto("COD" & Mid(LFic, 4, 3)).Focus()

                            '   SI ES UN PEDIDO A PREFACTURAS, SE AUTOLAN CON EL APARTADO DE LINEAS PC DE LA FACTURA

                            If Pantalla = "U-PED-PREF" Then
                                Texto("COD" & Mid(LFic, 4, 3)).Text = ""
                                Procesa_Funcion("(FUN-LINDPCFRUT=@DOCCPC|@TIPCPC|@NUMCPC)")
                                Procesa_Funcion_01 = ""
                                Exit Function
                            End If

                        End If

                        LExiste_Texto = True

                    End If

                End If

                LProv = "99999"   ' Si no tenemos proveedor no podremos buscar articulos sin proveedor

                If Existe_Texto("PRO" & Fic) Then
                    LProv = TextoText("PRO" & Fic)
                End If

                ' En los cuadros de grabación de pedidos de compra el código de proveedor está en la cabecera
                If Existe_Texto("PROVEEDOR") Then LProv = TextoText("PROVEEDOR")

                ' Fields 1 to 5, the two text names, the supplier, the two weight variables,
                ' LCodigo and LSiguiente go to Buscar_Art. Its return value is the code to show,
                ' and LPeso, LPes and LCodigo are read after the call.
                LFic_Aux = Buscar_Art(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LLine, LLine1, LProv, LPeso, LPes, LCodigo, LSiguiente)

                ' With lots and Par("ETIQARTETX") at 1, the quantity text gets LPeso, or 1 when
                ' LPeso is zero.
                If Par("LOT") = "S" And Pantalla <> "M-ETX" And Par("ETIQARTETX") = "1" Then
                    If Existe_Texto("CAN" & Mid(LFic, 4, 3)) Then
                        If LPeso = 0 Then
                            Texto("CAN" & Mid(LFic, 4, 3)).Text = 1
                        Else
                            Texto("CAN" & Mid(LFic, 4, 3)).Text = LPeso
                        End If
                    End If
                End If

                ' Only CODD texts take part, with names built by replacement. CODDAC maps to
                ' CAJDAC, UNICAJDAC, PREDAC and CANDAC.
                If LPeso <> 0 And Existe_Texto(Replace(LLine, "CODD", "CAJD")) Then
                    If InStr(LLine, "CODD") > 0 Then
                        ' When the units-per-box value is 0 or 1, LPeso goes into the boxes text.
                        ' The exception is CANTIDAD ES IMPORTE, which moves LPeso into the price
                        ' and sets boxes and quantity to 1. With any other units-per-box value,
                        ' boxes become 1.
                        If Valor(TextoText(Replace(LLine, "CODD", "UNICAJD"))) = 1 Or Valor(TextoText(Replace(LLine, "CODD", "UNICAJD"))) = 0 Then
                            If LCodigo = "CANTIDAD ES IMPORTE" Then
                                Texto(Replace(LLine, "CODD", "PRED")).Text = LPeso
                                Texto(Replace(LLine, "CODD", "CAJD")).Text = 1
                                Texto(Replace(LLine, "CODD", "CAND")).Text = 1
                            Else
                                Texto(Replace(LLine, "CODD", "CAJD")).Text = LPeso
                            End If
                        Else
                            Texto(Replace(LLine, "CODD", "CAJD")).Text = 1
                        End If
                    End If
                End If
                ' A non-zero second weight from the search goes into the matching PESD text of a
                ' CODD line.
                If LPes <> 0 And Existe_Texto(Replace(LLine, "CODD", "PESD")) Then
                    If InStr(LLine, "CODD") > 0 Then
                        Texto(Replace(LLine, "CODD", "PESD")).Text = LPes
                    End If
                End If

                ' BUSCAR EANART opens M-ART modally with a chain of instructions that searches
                ' EANART for the returned value. The code text is cleared, and the function
                ' returns without further focus handling.
                If LCodigo = "BUSCAR EANART" Then
                    LTexto1.Text = ""
                    LCodigo = ""
                    Procesa_Funcion("(FUN-ABRE-PANTA=M-ART|(FUN-PREP-ENVIO=!PANTALLA|M-ART|0|" & LTexto1.Nombre & "|CODART)(BOT-HER-BUS)(FUN-ASIGNACION=EANART|" &
                                    LFic_Aux & ")(BOT-HER-ACE)|SI|MODAL)")
                    No_Enfoque = True
                    Procesa_Funcion_01 = ""
                    Exit Function
                End If

                ' When the result is a wildcard pattern and Par("BUSCODART") is S, the pattern is
                ' left in the code text for another search, and focus handling is skipped.
                If wilcard(LFic_Aux) And Par("BUSCODART") = "S" Then
                    LTexto1.Text = LFic_Aux
                    No_Enfoque = True
                    Procesa_Funcion_01 = ""
                    Exit Function
                End If

                If LPeso = 0 And TextoText("LINAUT") = "S" Then    ' SI LPESO ES CERO Y ES R-LIN, LO PONEMO EN AUTOMATICO
                    LPeso = 1
                End If

                If LPeso <> 0 Then

                    If Valor(TextoText("WCAN")) <> 0 Then   ' WCAN es el contador para dar +N una nota
                        LPeso = LPeso * Valor(TextoText("WCAN"))
                    End If

                    If InStr(LLine, "COD") > 0 And Existe_Texto(Replace(LLine, "COD", "CAN")) Then

                        If Mid(Pantalla, 1, 5) = "M-STO" Then
                            ' On M-STO screens, CANACTDAP becomes CA1DAP plus the scanned
                            ' quantity.
                            Texto("CANACTDAP").Text = Valor(Texto("CA1DAP").Text) + LPeso
                        End If

                        ' A quantity of exactly 1 does not overwrite an existing non-zero
                        ' quantity. For example, CAN 4 with LPeso 1 stays 4, while LPeso 2 with
                        ' WCAN 3 writes 6. Nothing is written on U-PES-FAB screens with
                        ' Par("DF3PEND") at S, nor for CANTIDAD ES IMPORTE.
                        If (LPeso <> 1 Or Valor(TextoText(Replace(LLine, "COD", "CAN"))) = 0) AndAlso
                        Not (Mid(Pantalla, 1, 9) = "U-PES-FAB" And Par("DF3PEND") = "S") Then
                            If LCodigo <> "CANTIDAD ES IMPORTE" Then
                                Texto(Replace(LLine, "COD", "CAN")).Text = LPeso
                            End If
                        End If

                    ElseIf InStr(LLine, "ART") > 0 And Existe_Texto(Replace(LLine, "ART", "CAN")) Then

                        ' For ART-named texts the quantity goes to the matching CAN text without
                        ' the 1-versus-existing rule.
                        Texto(Replace(LLine, "ART", "CAN")).Text = LPeso

                    End If

                End If

                ' ELIGE-PRM clears the code and lets Elige_Prm choose, and the usual automatic
                ' focus move is blocked.
                If LFic_Aux = "ELIGE-PRM" Then

                    LTexto1.Text = ""
                    Elige_Prm(LCampos(1), LLine)
                    No_Enfoque1 = True
                Else

                    ' The code text is rewritten and its links are refreshed when the search
                    ' returned a different code, or when lot or EAN handling already decided the
                    ' article.
                    If (LFic_Aux <> "" And LFic_Aux <> LCampos(1)) Or LExiste_Texto Then

                        LTexto1.Text = LFic_Aux

                        Haz_Enlazas(LTexto1, True, False)

                        If LCodigo = "CANTIDAD ES IMPORTE" Then Texto(Replace(LLine, "CODD", "PRED")).Text = LPeso

                    End If

                End If

                ' After a scanned label, focus moves by screen. U-PED-PES goes to the quantity.
                ' M-TPV goes to boxes when visible and automatic mode is off, and to quantity
                ' otherwise. Other screens go to weight for K items with no weight, or else a Down
                ' key press is sent.
                If Par("ETIQARTETX") = "1" And LExiste_Texto Then
                    Select Case Pantalla
                        Case "U-PED-PES"
                            No_Enfoque1 = True
                            Texto("CANDPC").Focus()
                        Case "M-TPV"
                            No_Enfoque1 = True
                            If Texto("CAJDAC").Visible And Par("TPVAUT") <> "S" And TextoText("LINAUT") <> "S" Then
                                Texto("CAJDAC").Focus()
                            Else
                                Texto("CANDAC").Focus()
                            End If
                        Case Else
                            If TextoText("KOUDAC") = "K" And Valor(TextoText("PESDAC")) = 0 Then
                                No_Enfoque1 = True
                                Texto("PESDAC").Focus()
                            Else
                                SendKeys.Send("{DOWN}")
                            End If
                    End Select
                End If

            Case "COND-VIBOT="

                '   FUN-COND-VIBOT=      ejecuta la condición  para saber si esta visible o no el boton

                LCampos = Get_Campos(Parametros)

                ' The button's tab is selected first so that Visible reports the button itself and
                ' not its hidden page. Field 2 runs when the button is visible and field 3 when it
                ' is not.
                If Tabs > 0 AndAlso (Tab_Act() <> Campos_Tab(Boton(LCampos(1)).Caption) - 1 _
             And Campos_Tab(Boton(LCampos(1)).Caption) <> 0) Then
                    Tab.SelectedIndex = Campos_Tab(Boton(LCampos(1)).Caption) - 1
                End If

                If Boton(LCampos(1)).Visible Then
                    LPartes = Get_Partes(LCampos(2))
                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid
                    GoTo Salir_Funcion
                Else
                    LPartes = Get_Partes(LCampos(3))
                    For LPos_Grid = 1 To LPartes.Length - 1

                        LFuncion = Procesa_Funcion(LPartes(LPos_Grid))

                    Next LPos_Grid
                End If

            Case "CCOLOR-BOT="

                '   FUN-CCOLOR-BOT=

                LCadena = Traduce_Campos(Parametros, False)

                LCampos = Get_Campos(LCadena)

                ' A missing button ends the function quietly. Colours are resolved through MiColor
                ' without the screen context used for texts.
                If Not Existe_Boton(LCampos(1)) Then GoTo Salir_Funcion
                Boton(LCampos(1)).BackColor = MiColor(LCampos(2), "", "")
                Boton(LCampos(1)).ForeColor = MiColor(LCampos(3), "", "")

            Case Else

                ' The name matched no case here. Funcion_Procesada is set False and the empty
                ' LFuncion is returned.
                Funcion_Procesada = False

        End Select

Salir_Funcion:

        If LCampos IsNot Nothing Then LCampos = Nothing
        If LPartes IsNot Nothing Then LPartes = Nothing
        If LCampos1 IsNot Nothing Then LCampos1 = Nothing

        ' The result is the last nested instruction result, or empty when the chosen case ran
        ' none.
        Procesa_Funcion_01 = LFuncion

    End Function

End Class
