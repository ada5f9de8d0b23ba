' Focus navigation, entry copying, quick-entry saving, company folder listing and caret position
' capture for the maintenance form, all working on named controls fetched through Texto and Boton.
' Busca_Txt walks the form's field list (Campos) or a grid's column list to move focus. It honours
' per-field jump targets, tab pages and the shared flags No_Enfoque, No_Enfoque1, Cancela_Accion
' and Ha_Enfocado_Txt_En_Txt_Acd. Copiar_Asiento duplicates the lines of an existing entry into
' the current one, saving the header first when Fas_Bot reports 1 for the save button. Grabar_CA1
' calls Check_cuadre_CA1 and, only when it returns True, turns the user's CA1 rows into entries
' and clears CA1.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves focus from the field named Actual to the next (Direcc &gt; 0) or previous (Direcc &lt;
    ''' 0) field that accepts it; Direcc = 0 or a raised No_Enfoque/No_Enfoque1 does nothing. Fields
    ''' without a list walk Campos.Columns, list fields walk the grid's column table, both wrapping
    ''' at the ends and giving up after at most 2001 passes.
    ''' </summary>
    Private Sub Busca_Txt(ByVal Actual As String, ByVal Direcc As Short)
        Dim actualSi As Short, Oc As Short, Og As Short
        Dim ctrSi, ctrSig, ctrSalto As MiTextbox, ii As Short
        actualSi = 0
        ctrSi = Texto(Actual)
        If Nada(ctrSi.Lis, False) Then    ' -Si el campo actual no es lista
            If No_Enfoque Or No_Enfoque1 Or Direcc = 0 Then Exit Sub
            ii = Campos.Columns.IndexOf(ctrSi.Nombre)
            Do
                ' A flag raised elsewhere ends the walk at the start of a pass and is reset, so it
                ' acts only once.
                If Ha_Enfocado_Txt_En_Txt_Acd Then
                    Ha_Enfocado_Txt_En_Txt_Acd = False
                    Exit Sub
                End If
                If No_Enfoque Then Exit Do
                ' No_Enfoque ends the loop, while No_Enfoque1 ends the whole call and is cleared,
                ' so each suppression request is honoured once.
                If No_Enfoque1 Then No_Enfoque1 = False : Exit Sub
                ii += Direcc
                ' Wraps around: with 5 columns, ii = 4 plus 1 gives 0, and ii = 0 minus 1 gives 4.
                If ii < 0 Then ii = Campos.Columns.Count - 1
                If ii > Campos.Columns.Count - 1 Then ii = 0
                ' The adjacent column is the default candidate; a Sig/Ant jump target may replace
                ' it below.
                ctrSig = Texto(Campos.Columns(ii).ColumnName)

                If Direcc > 0 Then
                    'sig comprobación
                    If ctrSi.Sig <> "" Then
                        ctrSalto = Texto(ctrSi.Sig)
                        ' A jump target equal to the field's own name keeps focus on it. Outside a
                        ' search, its Acd actions run with Procesando_Txt_Acd raised and the field
                        ' name published, then its Aca actions run, and the whole text is selected
                        ' unless the field is multiline.
                        If Not Buscando And ctrSi.Sig = ctrSi.Nombre Then
                            Dim dc As String
                            dc = ctrSi.Acd
                            If dc <> "" Then
                                Procesando_Txt_Acd = True
                                Procesando_Txt_Acd_Nombre = ctrSi.Nombre
                                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then Depura("     PROCESA ACCIONES " & ctrSi.Nombre & ".ACDTXTsig: " & dc, False)
                                Procesa_Acciones(dc)
                                Procesando_Txt_Acd = False
                                Procesando_Txt_Acd_Nombre = ""
                            End If
                            dc = ctrSi.Aca
                            If dc <> "" Then
                                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then Depura("     PROCESA ACCIONES " & ctrSi.Nombre & ".ACATXT: " & dc, False)
                                Procesa_Acciones(dc)
                            End If

                            If Not ctrSi.Multiline Then    ' -Si no es un campo multinivel selecciona el contenido
                                ctrSi.SelectionStart = 0
                                ctrSi.SelectionLength = Len(ctrSi.Text)
                            End If


                        End If

                        ' The jump target is used only if it is visible (or flagged VisSN) and
                        ' editable; otherwise the adjacent column stays the candidate.
                        If (ctrSalto.VisSN Or ctrSalto.Visible) And Not ctrSalto.ReadOnly Then
                            ctrSig = ctrSalto
                            ' ii is moved to the target's column so the next pass continues from
                            ' there.
                            ii = Campos.Columns.IndexOf(ctrSig.Nombre)
                        End If
                    End If

                Else
                    'ant comprobación
                    If ctrSi.Ant <> "" Then
                        ctrSalto = Texto(ctrSi.Ant)
                        ' Same self-jump handling as the forward case, triggered by Ant; the debug
                        ' text still says ACDTXTsig.
                        If Not Buscando And ctrSi.Ant = ctrSi.Nombre Then
                            Dim dc As String
                            dc = ctrSi.Acd
                            If dc <> "" Then
                                Procesando_Txt_Acd = True
                                Procesando_Txt_Acd_Nombre = ctrSi.Nombre
                                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then Depura("     PROCESA ACCIONES " & ctrSi.Nombre & ".ACDTXTsig: " & dc, False)
                                Procesa_Acciones(dc)
                                Procesando_Txt_Acd = False
                                Procesando_Txt_Acd_Nombre = ""
                            End If
                            dc = ctrSi.Aca
                            If dc <> "" Then
                                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then Depura("     PROCESA ACCIONES " & ctrSi.Nombre & ".ACATXT: " & dc, False)
                                Procesa_Acciones(dc)
                            End If

                            If Not ctrSi.Multiline Then    ' -Si no es un campo multinivel selecciona el contenido
                                ctrSi.SelectionStart = 0
                                ctrSi.SelectionLength = Len(ctrSi.Text)
                            End If


                        End If

                        If (ctrSalto.VisSN Or ctrSalto.Visible) And Not ctrSalto.ReadOnly Then
                            ctrSig = ctrSalto
                            ii = Campos.Columns.IndexOf(ctrSig.Nombre)
                        End If

                    End If
                End If
                ' Only visible, editable fields without a list are focus candidates; any other
                ' column costs a pass and the walk moves on.
                If ctrSig.Lis = "" And (ctrSig.VisSN Or ctrSig.Visible) And Not ctrSig.ReadOnly Then
                    If Tabs > 0 Then
                        ' Campos_Tab gives a 1-based page for the column caption; Oc is the
                        ' 0-based index, clamped to 0 for results of 0 or less.
                        Oc = Campos_Tab(Campos.Columns(ii).Caption) - 1
                        If Oc < 0 Then Oc = 0
                        If Not No_Enfoque And Not No_Enfoque1 Then
                            ' Page 0 gets special handling: from a page above 1 the form goes to
                            ' page 1, and on page 1 no switch is made; otherwise it switches only
                            ' when the page differs. Example: Tab_Act() = 3 and Oc = 0 select page
                            ' 1.
                            If Tab_Act() > 1 And Oc = 0 Then
                                Tab.SelectedIndex = 1
                            Else
                                If Tab_Act() <> Oc And Not (Tab_Act() = 1 And Oc = 0) Then Tab.SelectedIndex = Oc
                            End If
                        End If
                    End If
                    ' Flags are checked again after the page switch, since changing SelectedIndex
                    ' can run event handlers.
                    If No_Enfoque Then Exit Do
                    If No_Enfoque1 Then No_Enfoque1 = False : Exit Sub
                    ' Focus() returning True ends the walk, unless Cancela_Accion was raised
                    ' meanwhile; in that case the flag is reset and focus returns to the original
                    ' field.
                    If Not ctrSig.ReadOnly AndAlso ctrSig.Focus Then
                        If Cancela_Accion Then
                            Cancela_Accion = False
                            ctrSi.Focus()
                            Exit Sub
                        Else
                            Exit Do
                        End If
                    Else
                        ' When focus is refused, Abriendo_Otra or the suppression flags stop the
                        ' walk; otherwise the next column is tried.
                        If Abriendo_Otra Then Exit Do
                        If No_Enfoque Then Exit Do
                        If No_Enfoque1 Then No_Enfoque1 = False : Exit Sub
                    End If

                End If
                ' The counter only bounds the loop, for example when no column in the table can
                ' take focus.
                actualSi += 1
            Loop While actualSi <= 2000
        Else
            ' Og selects the grid's column table in Campos_Grid, looked up from the list name.
            Og = Gi(ctrSi.Lis)
            If No_Enfoque Or No_Enfoque1 Or Direcc = 0 Then Exit Sub
            ii = Campos_Grid(Og).Columns.IndexOf(ctrSi.Nombre)
            Do
                If Ha_Enfocado_Txt_En_Txt_Acd Then
                    Ha_Enfocado_Txt_En_Txt_Acd = False
                    Exit Sub
                End If
                ii += Direcc
                If ii < 0 Then ii = Campos_Grid(Og).Columns.Count - 1
                If ii > Campos_Grid(Og).Columns.Count - 1 Then ii = 0
                ctrSig = Texto(Campos_Grid(Og).Columns(ii).ColumnName)
                If Direcc > 0 Then
                    'sig comprobación
                    If ctrSi.Sig <> "" Then
                        ctrSalto = Texto(ctrSi.Sig)
                        ' Grid fields test only Visible for jump targets and candidates; VisSN is
                        ' not consulted, and a self-jump runs no actions.
                        If ctrSalto.Visible And Not ctrSalto.ReadOnly Then
                            ctrSig = ctrSalto
                            ii = Campos_Grid(Og).Columns.IndexOf(ctrSig.Nombre)
                        End If
                    End If
                Else
                    'ant comprobación
                    If ctrSi.Ant <> "" Then
                        ctrSalto = Texto(ctrSi.Ant)
                        If ctrSalto.Visible And Not ctrSalto.ReadOnly Then
                            ctrSig = ctrSalto
                            ii = Campos_Grid(Og).Columns.IndexOf(ctrSig.Nombre)
                        End If
                    End If
                End If
                If ctrSig.Visible And Not ctrSig.ReadOnly Then
                    If Tabs > 0 Then
                        Oc = Campos_Tab(Campos_Grid(Og).Columns(ii).Caption) - 1
                        If Oc < 0 Then Oc = 0
                        ' The page is switched whenever it differs, without the page 1 rule of the
                        ' form branch.
                        If Tab_Act() <> Oc Then Tab.SelectedIndex = Oc
                    End If
                    If Not ctrSig.ReadOnly Then
                        If ctrSig.Focus() Then Exit Do
                    End If
                    If No_Enfoque Then Exit Do
                    If No_Enfoque1 Then No_Enfoque1 = False : Exit Sub

                End If
                actualSi += 1
            Loop While actualSi <= 2000

        End If
    End Sub

    ''' <summary>
    ''' Appends every line of entry TipIni/AsiIni to entry TipFin/AsiFin, dated FecCas with diary
    ''' DiaCas; Empresa is not read. Works only while the HER-GRA button is enabled.
    ''' </summary>
    Private Sub Copiar_Asiento(ByVal TipFin As String, ByVal AsiFin As String, ByVal FecCas As String, ByVal DiaCas As String, ByVal TipIni As String, ByVal AsiIni As String, ByVal Empresa As String)
        Dim Werror As Boolean, Conserva_Amp As Boolean
        Dim RDas, RNueva As DataRow
        Dim Ds_Cas, Ds_Das As DataSet
        Dim Tabla As DataTable
        Dim Bot As MiButton
        Dim Nom_Cpt As String
        Dim Ev As New EventArgs
        If Not Boton("HER-GRA").Enabled Then
            MsgBox("Debe realizar el copiado de asiento cuano esté en un asiento nuevo o en modificaciones")
            Exit Sub
        End If
        ' Repeats until Get_Cas finds the source entry (Werror False), asking for another number
        ' each time; an empty answer cancels. An empty TipIni means the source has the target's
        ' type.
        Do
            If TipIni = "" Then TipIni = TipFin
            Ds_Cas = Get_Cas(Werror, TipIni, AsiIni, "*", False)
            If Not Werror Then Exit Do
            AsiIni = InputBox("   *** Asiento " & AsiIni & " no existe ***" & vbCrLf & vbCrLf & "Teclee Número de asiento (Esc para salir)", "Asiento:")
            If Nada(AsiIni, False) Then Exit Sub
        Loop
        ' The question is asked against the DOCCAS shown now, before the header copy below. If
        ' DOCCAS only becomes FAC there, Conserva_Amp stays False and the copied lines get rebuilt
        ' ampliations.
        If TextoText("DOCCAS") = "FAC" Then
            If MsgBoxResult.Yes = MsgBox("¿Desea conservar la ampliación de la factura original?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "CONSERVAR AMPLIACIÓN") Then
                Conserva_Amp = True
            Else
                Conserva_Amp = False
            End If
        End If
        ' In phase 1 the header is filled from the source (JUSCAS only if empty) and saved by
        ' clicking the button. If saving fails the copy stops; otherwise the target type and
        ' number are read back from the saved header.
        If Fas_Bot(IBot("HER-GRA")) = 1 Then
            Texto("DOCCAS").Text = Ds_Cas.Tables(0).Rows(0)("DOCCAS")
            Texto("EORCAS").Text = Ds_Cas.Tables(0).Rows(0)("EORCAS")
            If Nada(Texto("JUSCAS").Text, False) Then Texto("JUSCAS").Text = Ds_Cas.Tables(0).Rows(0)("JUSCAS")
            Texto("CLACAS").Text = Ds_Cas.Tables(0).Rows(0)("CLACAS")
            Bot = Boton("HER-GRA")
            If Bot.Visible And Bot.Enabled Then Boton_Click(Bot, Ev)
            If Not Ha_Grabado Then Exit Sub
            TipFin = Texto("TIPCAS").Text
            AsiFin = Texto("ASICAS").Text
        End If
        If Nada(Texto("CUEDAS").Text, False) Then Bajas_Grid_Linea("DAS", True)
        ' New lines are numbered after the target's highest LINDAS in steps of 10: with a maximum
        ' of 30, three copied lines get 40, 50 and 60.
        Dim Linea As Integer = CInt(Max_Campo("DAS", "LINDAS", "TIPDAS = '" & Replace(TipFin, "'", "''") & "' AND ASIDAS = " & Val(AsiFin), ""))
        Rarena()
        Ds_Das = Get_Das_All(Werror, TipIni, AsiIni, "*", False)
        For Each RDas In Ds_Das.Tables(0).Rows
            ' The account checks are string comparisons and only warn; the line is still copied.
            ' Example: concept 87 with account 6290001 sorts below "640" and triggers the notice,
            ' while 6400001 does not.
            If RDas("CONDAS") = 87 And (RDas("CUEDAS") < "640" Or RDas("CUEDAS") > "64099999999") Then
                MsgBox("AVISO: El concepto 87 sólo puede usarse con cuentas 640")
            End If
            If RDas("CONDAS") = 89 And (RDas("CUEDAS") < "4751" Or RDas("CUEDAS") > "47519999999") Then
                MsgBox("AVISO: El concepto 89 sólo puede usarse con cuentas 4751")
            End If
            ' The copy keeps the source line's other columns; key, date and diary are replaced,
            ' and PUNDAS is reset to N.
            RNueva = Copy_Row(RDas, "DAS", "DAS")
            Linea += 10
            RNueva("TIPDAS") = TipFin
            RNueva("ASIDAS") = AsiFin
            RNueva("LINDAS") = Linea
            RNueva("FECDAS") = FecCas
            RNueva("DIADAS") = DiaCas
            RNueva("PUNDAS") = "N"
            ' For invoices (FAC) the justification becomes the current NUMCAS. Unless the original
            ' ampliation is kept, AMPDAS is rebuilt as the trimmed concept name, a space and the
            ' current JUSCAS.
            If TextoText("DOCCAS") = "FAC" Then
                If Not Conserva_Amp Then
                    Nom_Cpt = Get_Cpt(Werror, RNueva("CONDAS"), "*", False).Tables(0).Rows(0)("NOMCPT")
                    RNueva("AMPDAS") = Trim(Nom_Cpt) & " " & TextoText("JUSCAS")
                End If
                RNueva("JUSDAS") = TextoText("NUMCAS")
            End If
            ' ActLin_Pre gets an empty clone as the before image and the new row as the after
            ' image, before Graba writes the row in mode A.
            Dim Tabla_Ant As DataTable = RNueva.Table.Clone()
            Tabla = Convierte_Row_Table(RNueva)
            ActLin_Pre(Tabla_Ant, Tabla)
            Graba("DAS", RNueva, "A", "", False, "", "", "", "", "")
        Next
        Rnormal()
        Texto("CUEDAS").Focus()
    End Sub

    ''' <summary>
    ''' Posts an Escape keystroke whenever the form enters menu mode, so the menu is left at once.
    ''' </summary>
    Private Sub FR_MANT_MenuStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MenuStart
        SendKeys.Send("{ESCAPE}")
    End Sub

    ''' <summary>
    ''' Turns the current user's CA1 rows into entries. Pending grids are saved and reloaded first,
    ''' Check_cuadre_CA1 must pass, both totals must be non-zero, and the user must confirm.
    ''' </summary>
    Private Sub Grabar_CA1()
        Graba_Grids()
        Actualiza_Grids()
        Dim Debe, Haber, Wdebe, Whaber As Double
        Dim RCa1 As DataRow, RCas As DataRow, RDas As DataRow
        Dim Wok As Boolean
        Dim TIP, ASI As String
        If Check_cuadre_CA1(Wdebe, Whaber) = True Then
            If Wdebe = 0 Or Whaber = 0 Then
                MsgBox("Debe especificar apuntes e importes antes de grabar")
                Exit Sub
            Else
                If MsgBoxResult.Yes = MsgBox("¿Desea grabar los asientos introducidos?", MsgBoxStyle.YesNo, "GRABAR ASIENTOS") Then
                    TIP = ""
                    ASI = ""
                    Debe = 0
                    Haber = 0
                    RCas = Nothing
                    RDas = Nothing
                    For Each RCa1 In Sel("SELECT * FROM CA1 WHERE USUCA1 = '" & Replace(Glo_Usu, "'", "''") & "'").Tables(0).Rows
                        If Not Nada(RCa1("DEBCA1")) Or Not Nada(RCa1("HABCA1")) Then
                            ' A new entry header starts whenever the running debit and credit
                            ' totals are equal, which holds for the first row (0 = 0). Example:
                            ' debit 100, credit 60 and credit 40 form one entry, and the next row
                            ' opens a second one. On SQL Server the previous entry is first passed
                            ' to PA_GENERA_DASC.
                            If Debe = Haber Then    ' Genera nuevo asiento
                                If SqlServer And (TIP <> "" Or ASI <> "") Then Sql("EXEC PA_GENERA_DASC '" & Replace(TIP, "'", "''") & "', '" & Replace(ASI, "'", "''") & "'", , , True)
                                RCas = New_row("CAS")
                                RCas("USUCAS") = Glo_Usu
                                If Par("ASI") = "3" Then
                                    RCas("DIACAS") = "HIS"
                                Else
                                    RCas("DIACAS") = "APU"
                                End If
                                RCas("TIPCAS") = Texto("TIPO").Text
                                RCas("FECCAS") = RCa1("FECCA1")
                                RCas("JUSCAS") = "RAPIDA"
                                ' Crea_Apunte with C creates the header; TIP and ASI are read from
                                ' RCas after the call, so they hold whatever values the header has
                                ' then.
                                Crea_Apunte(Wok, "C", RCas, RDas)
                                TIP = RCas("TIPCAS")
                                ASI = RCas("ASICAS")
                            End If
                            ' A row with both accounts yields a debit line and a credit line of
                            ' the same amount and adds to both totals.
                            If Not Nada(RCa1("DEBCA1")) Then
                                Debe += Valor_00(RCa1("IMPCA1"))
                                RDas = New_row("DAS")
                                RDas("IMPDAS") = Valor_00(RCa1("IMPCA1"))
                                RDas("CONDAS") = RCa1("CPTCA1")
                                RDas("AMPDAS") = RCa1("AMPCA1")
                                RDas("COADAS") = "D"
                                RDas("JUSDAS") = RCa1("JUSCA1")
                                RDas("CUEDAS") = RCa1("DEBCA1")
                                Crea_Apunte(Wok, "D", RCas, RDas)
                            End If
                            If Not Nada(RCa1("HABCA1")) Then
                                Haber += Valor_00(RCa1("IMPCA1"))
                                RDas = New_row("DAS")
                                RDas("IMPDAS") = Valor_00(RCa1("IMPCA1"))
                                RDas("CONDAS") = RCa1("CPTCA1")
                                RDas("AMPDAS") = RCa1("AMPCA1")
                                RDas("COADAS") = "H"
                                RDas("JUSDAS") = RCa1("JUSCA1")
                                RDas("CUEDAS") = RCa1("HABCA1")
                                Crea_Apunte(Wok, "D", RCas, RDas)
                            End If
                        End If
                    Next
                    ' The last entry still needs PA_GENERA_DASC, because the loop only runs it
                    ' when opening the next entry; afterwards the user's CA1 rows are deleted.
                    If SqlServer And (TIP <> "" Or ASI <> "") Then Sql("EXEC PA_GENERA_DASC '" & Replace(TIP, "'", "''") & "', '" & Replace(ASI, "'", "''") & "'", , , True)
                    Sql("DELETE FROM CA1 WHERE USUCA1 = '" & Replace(Glo_Usu, "'", "''") & "'", , , True)
                    Actualiza_Grids()
                    Texto("DEBCA1").Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when every debit/credit account exists and debits equal credits per date. Wdebe
    ''' and Whaber return the totals summed so far, which are the full totals when the result is
    ''' True.
    ''' </summary>
    Private Function Check_cuadre_CA1(ByRef Wdebe As Double, ByRef Whaber As Double) As Boolean
        Dim Desc As Double, Fecha_Ant As String = ""
        Wdebe = 0
        Whaber = 0
        Check_cuadre_CA1 = True

        For Each Row As DataRow In Sel("SELECT * FROM CA1 WHERE USUCA1 = '" & Replace(Glo_Usu, "'", "''") & "'").Tables(0).Rows
            ' Dates are compared only with the previous row, so groups are runs of equal
            ' consecutive FECCA1 values in query order. Totals are never reset, but since every
            ' earlier run had to balance, a mismatch at a date change belongs to the run just
            ' ended.
            If IsDate(Fecha_Ant) Then
                If Fecha_Ant <> Row("FECCA1") Then
                    Wdebe = Valor_00(Wdebe)
                    Whaber = Valor_00(Whaber)
                    If Wdebe <> Whaber Then
                        MsgBox("Fecha " & Fecha_Ant & " descuadrada" & vbCr &
                               "Debe = " & mk_edit("1", Str(Wdebe)) & vbCr &
                               "Haber = " & mk_edit("1", Str(Whaber)) & vbCr &
                               "Descuadre = " & mk_edit("1", Str(Wdebe - Whaber)))
                        Check_cuadre_CA1 = False
                        Exit For
                    End If
                End If
            End If
            Fecha_Ant = Row("FECCA1")
            ' A missing account is reported and makes the result False, but the scan continues.
            If Not Nada(Row("DEBCA1")) Then
                Wdebe += Valor_00(Row("IMPCA1"))
                If Not Existe_Mae(Row("DEBCA1")) Then
                    MsgBox("AVISO: Cuenta " & Row("DEBCA1") & " no existe")
                    Check_cuadre_CA1 = False
                End If
            End If
            If Not Nada(Row("HABCA1")) Then
                Whaber += Valor_00(Row("IMPCA1"))
                If Not Existe_Mae(Row("HABCA1")) Then
                    MsgBox("AVISO: Cuenta " & Row("HABCA1") & " no existe")
                    Check_cuadre_CA1 = False
                End If
            End If
        Next

        Desc = Valor_00(Wdebe) - Valor_00(Whaber)
        ' The final run is checked after the loop, and only while the result is still True.
        If Check_cuadre_CA1 And Desc <> 0 Then
            MsgBox("Fecha " & Fecha_Ant & " descuadrada" & vbCr &
                   "Debe = " & mk_edit("1", Str(Wdebe)) & vbCr &
                   "Haber = " & mk_edit("1", Str(Whaber)) & vbCr &
                   "Descuadre = " & mk_edit("1", Str(Wdebe - Whaber)))
            Check_cuadre_CA1 = False
        End If

    End Function
    ''' <summary>
    ''' Fills EMPRESA01 to EMPRESA10 with up to ten folders found under \SOFYSDAT on drives C to L,
    ''' in drive order and then in Directorios order. Errors are ignored throughout and cleared
    ''' after each drive.
    ''' </summary>
    Private Sub Empresas()
        Dim I, Ii, Jj As Short
        Dim Ii1, Segmento() As String
        Dim Control As Windows.Forms.TextBox


        Ii = 0
        On Error Resume Next
        For I = 0 To 9
            Ii1 = Chr(Asc("C") + I)
            Segmento = Directorios(Ii1 & ":\SOFYSDAT")
            ' Element 0 of the Directorios array is skipped.
            For Jj = 1 To UBound(Segmento)
                ' Excluded are names containing ZACT7, the folder equal to Glo_PathSin and, with
                ' Glo_Desarrollo set, everything not on drive G.
                If InStr(UCase(Segmento(Jj)), "ZACT7") = 0 And UCase(Segmento(Jj)) <> UCase(Glo_PathSin) And Not (Glo_Desarrollo And Ii1 <> "G") Then
                    Ii += 1
                    ' Format(Ii, "00") gives 01 to 10. Past ten only the inner loop exits, so
                    ' later drives are still scanned but fill nothing.
                    If Ii <= 10 Then
                        Control = Texto("EMPRESA" & Format(Ii, "00"))
                        Control.Text = Segmento(Jj)
                    Else
                        Exit For
                    End If
                End If
            Next
            Err.Clear()
        Next I
        On Error GoTo 0
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Reads the caret position in DOCUMENTO as a 1-based line and column and writes it, the
    ''' selection length or the selected text into fields chosen by Tipo_Campo (XYT, Y, TXT). An
    ''' empty Campo writes nothing, and focus always returns to DOCUMENTO.
    ''' </summary>
    Private Sub Posicion_Escaneo(ByVal Campo As String, ByVal Tipo_Campo As String)
        Dim Col As Short, Pos As Short, Actual As Short, Linea As Short
        Dim ObjetoQA As MiTextbox
        ObjetoQA = Texto("DOCUMENTO")
        Linea = 1
        Pos = 0
        ' Counts CR characters before the caret; each one raises Linea and moves Pos to its
        ' 1-based index. Example: "AB"+CR+LF+"CD" with SelectionStart 5 (before D) gives Linea 2,
        ' Pos 3 and Actual 3, because the LF is counted in the column.
        For Col = 1 To Len(ObjetoQA.Text)
            If Col < ObjetoQA.SelectionStart Then
                If Mid(ObjetoQA.Text, Col, 1) = vbCr Then
                    Linea += 1
                    Pos = Col
                End If
            End If
        Next Col
        Actual = ObjetoQA.SelectionStart - Pos + 1
        If Not Nada(Campo) Then
            ' XYT writes column, line and length into Campo+XCFGDOC, Campo+YCFGDOC and
            ' Campo+TCFGDOC.
            If Tipo_Campo = "XYT" Then
                Texto(Campo & "XCFGDOC").Text = CStr(Actual)
                Texto(Campo & "YCFGDOC").Text = CStr(Linea)
                Texto(Campo & "TCFGDOC").Text = CStr(ObjetoQA.SelectionLength)
            End If
            If Tipo_Campo = "Y" Then
                Texto(Campo).Text = CStr(Linea)
            End If
            If Tipo_Campo = "TXT" Then
                ' Mid is 1-based, hence SelectionStart + 1 for the 0-based selection start.
                Texto(Campo).Text = Mid(ObjetoQA.Text, ObjetoQA.SelectionStart + 1, ObjetoQA.SelectionLength)
            End If
        End If
        ObjetoQA.Focus()
    End Sub
End Class
