Imports CrystalDecisions.CrystalReports.Engine 'Para imprimir informes
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form
    Private Sub Procesa_Envio()

        ' Uni_Caj and Uni_Pal are handed to Buscar_Art. Uni_Caj is then written into the
        ' units-per-box field of the article line.
        Dim Uni_Caj, Uni_Pal As Double

        Abriendo_Otra = False

        ' When Glo_No_Enfoque_Envia is set, the no-focus flags from the previous step are kept.
        ' Otherwise they are cleared, so the restore-focus step near the end may move focus again.
        If Not Glo_No_Enfoque_Envia Then
            No_Enfoque = False
            No_Enfoque1 = False
        End If

        Dim Aux() As String
        Dim I As Short
        Dim Txt As String
        Dim Cam As String
        Dim Cam_Uni As String
        Dim W1 As String

        Dim MiTxt As MiTextbox

        ' Holds the name of the first textbox this message actually writes to. It decides which
        ' field gets focus, and it stays empty when nothing was written.
        Dim Primero_Modificable As String = ""

        If Comm_Envio <> "" Then
            W1 = Comm_Envio
            Pon_Barras(W1)
            ' The message is split into fields. Aux(1) must name the current screen, and field
            ' name/value pairs start at Aux(4).
            Aux = Get_Campos(W1)
            Quita_Barras_Campos(Aux)

            If Aux(1) = Pantalla And UBound(Aux) > 2 Then
                If UBound(Aux) > 3 Then
                    If Aux(3) = "1" Then 'from_code
                        ' Comm_Envio is cleared only once the message is accepted for this screen.
                        ' A message for another screen stays pending, but the focus block after
                        ' Fin_Envio still runs.
                        Procesando_Envio = True
                        Last_Texto_Tecleado = ""
                        Comm_Envio = ""
                        ' Pairs occupy indexes 4 and up, so the last index must be odd. For
                        ' example, UBound 7 gives the pairs (4,5) and (6,7), while UBound 6 would
                        ' leave a name with no value.
                        If Not Impar(UBound(Aux)) Then
                            MsgBox("AVISO: Incorrecto número de campos")
                            Procesando_Envio = False
                            ' The jump skips the flag resets below, but Procesando_Envio has
                            ' already been cleared. The focus logic still runs with
                            ' Primero_Modificable empty.
                            GoTo Fin_Envio
                        Else
                            For I = 4 To UBound(Aux) Step 2
                                Cam = Aux(I)
                                Txt = Aux(I + 1)

                                If Par("ARTAEA") = "S" Then
                                    ' The screen is matched on its first five characters against
                                    ' the comma list. Only article-code fields qualify. For
                                    ' example, "CODDPC" gives Cam_Uni "UNICAJDPC", while an ARTD
                                    ' name passes through Replace unchanged.
                                    If InStr("M-CRC,M-CPC,M-CAC,M-CFC,M-CRP,M-CPP,M-CAP,M-CFP,M-CMO,M-TPV,M-CEN,M-CRR", Mid(Pantalla, 1, 5)) > 0 And (Mid(Cam, 1, 4) = "CODD" Or Mid(Cam, 1, 4) = "ARTD") Then
                                        Cam_Uni = Replace(Cam, "CODD", "UNICAJD")
                                        ' The article lookup runs only when the units field
                                        ' already holds exactly the incoming value. The incoming
                                        ' text is then replaced by Buscar_Art's result.
                                        If Aux(2) <> "M-ARA" And TextoText(Cam_Uni) = Txt Then
                                            Dim Lot_Art As String = ""
                                            Txt = Buscar_Art(Txt, "", "", "", "", Cam, "", "", Uni_Caj, Uni_Pal, Lot_Art, "")
                                            ' The UNICAJ prefix check stops an ARTD name, which
                                            ' Replace left unchanged, from having its own text
                                            ' overwritten with the box units.
                                            If Existe_Texto(Cam_Uni) And Mid(Cam_Uni, 1, 6) = "UNICAJ" Then
                                                Texto(Cam_Uni).Text = CStr(Uni_Caj)
                                            End If
                                        End If
                                    End If
                                End If

                                If Cam <> "" Then
                                    ' A name with no textbox on this screen is sent to the script
                                    ' engine as an assignment instead. "#" becomes "!", the field
                                    ' marker Procesa_Funcion looks for, and escaped "\|" is turned
                                    ' back into "|".
                                    If Not Existe_Texto(Cam) Then
                                        Cam = Replace(Cam, "#", "!")
                                        Procesa_Funcion("(FUN-ASIGNACION=" & Cam & "|" & Trim(Replace(Txt, "\|", "|")))
                                    Else
                                        MiTxt = Texto(Cam)
                                        Dim Continuar As Boolean
                                        Continuar = True

                                        ' While searching, these description fields are never
                                        ' filled. InStr matches Cam as any substring of the list,
                                        ' not only as a whole entry.
                                        If Buscando AndAlso InStr("DESDRC,DESDPC,DESDAC,DESDFC,DESDRP,DESDPP,DESDAP,DESDFP", Cam) > 0 Then
                                            Continuar = False
                                        End If

                                        ' In search mode with a file set, a writable field is
                                        ' skipped when it belongs to neither file check and has an
                                        ' empty Con.
                                        If Buscando And Fic <> "" And Continuar And Not MiTxt.ReadOnly Then
                                            If Not Es_Del_Fichero(MiTxt.Nombre, MiTxt.Lis) Then
                                                If Not Es_De_Este_Fichero(MiTxt.Nombre, MiTxt.Lis) Then
                                                    If MiTxt.Con = "" Then
                                                        Continuar = False

                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' Read-only fields are written only on screens whose name
                                        ' starts with U-MARCA.
                                        If Continuar And (Not MiTxt.ReadOnly Or Mid(Pantalla, 1, 7) = "U-MARCA") Then
                                            Dim Txt_Sal As String = Trim(Replace(Txt, "\|", "|"))
                                            ' When the field already holds the same value, it is
                                            ' emptied first, so the assignment below is still a
                                            ' change of text.
                                            If MiTxt.Text = Txt_Sal Then
                                                MiTxt.Text = ""
                                            End If
                                            ' Only Tip A and F fields are cut to MaxLength. For
                                            ' example, MaxLength 5 and "ABCDEFG" give "ABCDE"
                                            ' after the warning. A MaxLength of 0 means no limit
                                            ' here.
                                            If MiTxt.Tip = "A" Or MiTxt.Tip = "F" Then
                                                If MiTxt.MaxLength > 0 And MiTxt.MaxLength < Len(Txt_Sal) Then
                                                    MsgBox("AVISO: El texto " & vbCr & Txt_Sal & vbCr & " ha sido truncado por exceso de tamaño" & vbCr & "Texto de pantalla : " & MiTxt.Nombre, vbCritical)
                                                    Txt_Sal = Trim(Mid(Txt_Sal, 1, MiTxt.MaxLength))
                                                End If
                                            End If


                                            MiTxt.Text = Txt_Sal
                                            If Primero_Modificable = "" Then
                                                Primero_Modificable = MiTxt.Nombre
                                            End If
                                        End If
                                    End If
                                End If
                            Next I
                        End If
                    End If
                    ' These resets run after every pair is processed, and also when Aux(3) is not
                    ' "1".
                    Procesando_Envio = False

                    Glo_No_Enfoque_Envia = False
                End If
            End If
' From here the field to focus is chosen by screen and by Empresa settings. Each rule below
' rewrites the name held in Primero_Modificable.
Fin_Envio:

            ' On these screens a filled first field moves focus from the lot field to the quantity
            ' field. For example, "LOTDAC" becomes "CANDAC".
            If Pantalla = "M-CAC-AGRO" Or Pantalla = "M-CFC-AGRO" Or Mid(Pantalla, 1, 8) = "M-CAC-FR" Or Pantalla = "M-CFC-FRUT" Then
                If TextoText(Primero_Modificable) <> "" Then
                    Primero_Modificable = Replace(Primero_Modificable, "LOTD", "CAND")
                End If
            ElseIf Pantalla = "M-CAC-LAVA" Then
                If TextoText(Primero_Modificable) <> "" Then
                    Primero_Modificable = Replace(Primero_Modificable, "CODD", "TEXD")
                End If
            ElseIf InStr("M-CRC,M-CPC,M-CAC,M-CFC,M-CRP,M-CPP,M-CAP,M-CFP,M-CMO,M-TPV,M-CEN,M-CRR", Mid(Pantalla, 1, 5)) > 0 And (Mid(Primero_Modificable, 1, 4) = "CODD" Or Mid(Primero_Modificable, 1, 4) = "ARTD") AndAlso TextoText(Primero_Modificable) <> "" Then
                If TextoText("LINART") = "T" Then
                    Primero_Modificable = Replace(Primero_Modificable, "CODD", "DESD")
                    Primero_Modificable = Replace(Primero_Modificable, "ARTD", "DESD")
                Else
                    ' foc becomes True once a visible, writable target is found, and every later
                    ' rule in this branch is then skipped.
                    Dim foc As Boolean = False

                    If Not foc And Empresa("EVTATRO") Then
                        ' The name is rewritten even when the new field turns out not to exist.
                        ' For example, "CODDPC" stays "ALMDPC", and the later CODD/ARTD
                        ' replacements then have no effect.
                        Primero_Modificable = Replace(Primero_Modificable, "CODD", "ALMD")
                        Primero_Modificable = Replace(Primero_Modificable, "ARTD", "ALMD")
                        Dim NewCampo As String
                        NewCampo = Replace(Primero_Modificable, "CAND", "ALMD")
                        If Existe_Texto(NewCampo) Then
                            With Texto(NewCampo)
                                If .Visible And Not .ReadOnly Then
                                    Primero_Modificable = NewCampo
                                    foc = True
                                End If
                            End With
                        End If
                    End If
                    If Not foc And Empresa("DENTISTA") Then
                        Primero_Modificable = Replace(Primero_Modificable, "CODD", "TEXD")
                        Primero_Modificable = Replace(Primero_Modificable, "ARTD", "TEXD")
                        Dim NewCampo As String
                        NewCampo = Replace(Primero_Modificable, "CAND", "TEXD")
                        If Existe_Texto(NewCampo) Then
                            With Texto(NewCampo)
                                If .Visible And Not .ReadOnly Then
                                    Primero_Modificable = NewCampo
                                    foc = True
                                End If
                            End With
                        End If
                    End If
                    ' Unless TEXTILD is set, the quantity field is preferred, falling back to the
                    ' original name when no such textbox exists.
                    If Not foc And Not Empresa("TEXTILD") Then
                        Dim NewCampo As String
                        NewCampo = Primero_Modificable
                        Primero_Modificable = Replace(Primero_Modificable, "CODD", "CAND")
                        Primero_Modificable = Replace(Primero_Modificable, "ARTD", "CAND")
                        If Not Existe_Texto(Primero_Modificable) Then
                            Primero_Modificable = NewCampo
                        End If
                        ' A box-count field, then a lot field, are tried in turn, and a visible,
                        ' writable lot field overrides the box field. Example: "CODDAC" becomes
                        ' "CANDAC", then "CAJDAC" if visible, then "LOTDAC" if visible.
                        If Not Empresa("RALRELIA") And Not Empresa("BELDERIX") Then
                            If Empresa("BELVIMEX") Then
                                NewCampo = Primero_Modificable
                            Else
                                NewCampo = Replace(Primero_Modificable, "CAND", "CAJD")
                            End If
                            If Existe_Texto(NewCampo) Then
                                With Texto(NewCampo)
                                    If .Visible And Not .ReadOnly Then
                                        Primero_Modificable = NewCampo
                                        foc = True
                                    End If
                                End With
                            End If
                            NewCampo = Replace(Primero_Modificable, "CAND", "LOTD")
                            NewCampo = Replace(NewCampo, "CAJD", "LOTD")
                            If Existe_Texto(NewCampo) Then
                                With Texto(NewCampo)
                                    If .Visible And Not .ReadOnly Then
                                        If Not Empresa("GARVABEX") Then

                                            ' On M-CPC-AMP, LOTDPC is not taken, yet foc is still
                                            ' set, so the box or quantity field keeps the focus.
                                            If Not (Pantalla = "M-CPC-AMP" And NewCampo = "LOTDPC") Then
                                                Primero_Modificable = NewCampo
                                            End If
                                            foc = True
                                        End If
                                    End If
                                End With
                            End If
                        End If
                    End If
                End If
            End If
            ' On M-CAP-FRUT, these settings send focus from the quantity field to F_BULDAP.
            If Primero_Modificable = "CANDAP" And Pantalla = "M-CAP-FRUT" Then
                If Empresa("BELDERIX") Or Empresa("RALRELIA") Or Empresa("DALLERO") Then
                    Primero_Modificable = "F_BULDAP"
                End If
            End If

            If Empresa("METALSQL") Then
                ' Under METALSQL a lot field gives way to the quantity field. For example,
                ' "LOTDRC" becomes "CANDRC".
                If Primero_Modificable = "LOTDRC" Or Primero_Modificable = "LOTDPC" Or Primero_Modificable = "LOTDAC" Or Primero_Modificable = "LOTDFC" Then
                    Primero_Modificable = Replace(Primero_Modificable, "LOT", "CAN")
                End If
            End If
            ' The chosen field gets focus with all of its text selected, and is remembered as the
            ' last clicked field.
            If Primero_Modificable <> "" And Existe_Texto(Primero_Modificable) Then
                Texto(Primero_Modificable).Focus()
                Texto(Primero_Modificable).SelectionStart = 0
                Texto(Primero_Modificable).SelectionLength = Len(Texto(Primero_Modificable).Text)
                Ultimo_Txt_Clickeado = Primero_Modificable

            End If
        End If

        ' Separately from any message, actions queued for this screen run here.
        If Comm_Pantalla = Pantalla Then
            ' A queued FUN-CURSOR-FIN only clears the queue and returns early, which also skips
            ' the default-focus step below. TAC-TEC is the exception.
            If InStr(Comm_Pantalla_Acciones, "FUN-CURSOR-FIN") > 0 And Pantalla <> "TAC-TEC" Then
                Comm_Pantalla_Acciones = ""
                Exit Sub
            Else
                Dim Comm_Acciones As String
                Dim Msg As String

                ' The queue is copied and cleared before running, so actions queued during
                ' Procesa_Acciones are not wiped afterward.
                Comm_Acciones = Comm_Pantalla_Acciones
                Comm_Pantalla_Acciones = ""
                Comm_Pantalla = ""
                Procesando_Comm_Pantalla_Acciones = True
                ' Search actions are refused while a record is being added or modified. The
                ' message names the operation, Fi1Frm and the record key.
                If (InStr(Comm_Acciones, "BOT-HER-BUS") > 0 Or InStr(Comm_Acciones, "BUSCAR") > 0) And (Es_Modi Or Es_Alta) Then
                    If Es_Modi Then
                        Msg = "la modificación"
                    Else
                        Msg = "el alta"
                    End If
                    MsgBox("Finalice " & Msg & " de " & Fi1Frm & " " & Clave_Txt_Textos() & " para poder hacer búsquedas")
                Else
                    Procesa_Acciones(Comm_Acciones)
                End If

                Procesando_Comm_Pantalla_Acciones = False
                Procesando_Acciones = False
            End If

        End If

        ' On first load, default focus is applied unless the actions already focused a textbox or
        ' changed tab. No_CambiaTab is held True during that call.
        If Primera_Carga Then
            If Not Ha_Enfocado_Txt_En_Acciones And Not Tab_Cambiado_Acciones Then
                No_CambiaTab = True
                Enfoque_Defecto(False, "")
                No_CambiaTab = False
            End If
        Else
            Dim Lanzado_Focus As Boolean = False
            ' When this message focused nothing, the screen has changed since Last_Pantalla and
            ' no-focus flag is set, focus returns to Ultimo_Txt if it is writable.
            If Primero_Modificable = "" And Last_Pantalla <> Pantalla And Not No_Enfoque And Not No_Enfoque1 Then
                If Not Nada(Ultimo_Txt, False) Then
                    If Existe_Texto(Ultimo_Txt) Then
                        If Not Texto(Ultimo_Txt).ReadOnly Then
                            Lanzado_Focus = True
                            Texto(Ultimo_Txt).Focus()
                            Texto(Ultimo_Txt).SelectionStart = 0
                            Texto(Ultimo_Txt).SelectionLength = Len(Texto(Ultimo_Txt).Text)
                            Ultimo_Txt_Clickeado = Ultimo_Txt
                        End If
                    End If
                End If
            End If
            ' Otherwise, on the first tab with list rows, LISCTR gets focus while browsing, and
            ' the current row is reselected unless the index is -1.
            If Not Ha_Enfocado_Txt_En_Acciones And Not Lanzado_Focus And Tab_Act() = 0 And Hay_Lista Then
                If ListaDs.Tables.Count > 0 Then
                    If ListaDs.Tables(0).Rows.Count > 0 Then
                        If Not Es_Alta And Not Es_Modi Then
                            If Existe_Texto("LISCTR") Then Texto("LISCTR").Focus()
                        End If
                        If Lista.CurrentRowIndex <> -1 Then Lista.Select(Lista.CurrentRowIndex)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a condition identifying the list's current row. Each list column that also exists in
    ''' Campos and is unique, or every shared column when Cols_Selec has DISTINCT, adds " AND column
    ''' = value". The joined text is then passed through Quita_and.
    ''' </summary>
    Private Function Registro_Cond() As String

        If ListaDs.Tables.Count = 0 Then
            Registro_Cond = ""
            Exit Function
        End If

        Registro_Cond = ""
        ' Columns are read by list position I, so the list's column order must match
        ' ListaDs.Tables(0).
        For I As Short = 0 To ListaDs.Tables(0).Columns.Count - 1
            Dim ColN As String = ListaDs.Tables(0).Columns(I).ColumnName
            If Campos.Columns.IndexOf(ColN) <> -1 Then
                If Campos.Columns(ColN).Unique Or InStr(Cols_Selec, "DISTINCT") > 0 Then
                    Select Case Campos.Columns(ColN).DataType.ToString
                        Case "System.String"
                            ' When reading the current row throws, the previous row is read
                            ' instead. For example, a failure on row 5 uses row 4.
                            Try
                                ' Strings are quoted with Literal_Cadena. Dates and doubles go
                                ' through Construct with "F" or "N", and any other type is
                                ' concatenated as it stands.
                                Registro_Cond = Registro_Cond & " AND " & ColN & " = " & Literal_Cadena(Lista.Item(Lista.CurrentCell.RowNumber, I))
                            Catch ex As Exception
                                Registro_Cond = Registro_Cond & " AND " & ColN & " = " & Literal_Cadena(Lista.Item(Lista.CurrentCell.RowNumber - 1, I))
                            End Try
                        Case "System.DateTime"
                            Try
                                Registro_Cond = Registro_Cond & Construct(Lista.Item(Lista.CurrentCell.RowNumber, I), ColN, "F", False)
                            Catch ex As Exception
                                Registro_Cond = Registro_Cond & Construct(Lista.Item(Lista.CurrentCell.RowNumber - 1, I), ColN, "F", False)
                            End Try
                        Case "System.Double"
                            Try
                                Registro_Cond = Registro_Cond & Construct(Lista.Item(Lista.CurrentCell.RowNumber, I), ColN, "N", False)
                            Catch ex As Exception
                                Registro_Cond = Registro_Cond & Construct((Lista.Item(Lista.CurrentCell.RowNumber - 1, I)), ColN, "N", False)
                            End Try
                        Case Else
                            Try
                                Registro_Cond = Registro_Cond & " AND " & ColN & " = " & Lista.Item(Lista.CurrentCell.RowNumber, I)
                            Catch ex As Exception
                                Registro_Cond = Registro_Cond & " AND " & ColN & " = " & Lista.Item(Lista.CurrentCell.RowNumber - 1, I)
                            End Try
                    End Select
                End If
            End If
        Next
        Registro_Cond = Quita_and(Registro_Cond)

    End Function

    ''' <summary>
    ''' Wraps the value in double quotes and doubles any embedded quote. For example, ab"c becomes
    ''' "ab""c". Nothing or DBNull gives "" because Convert.ToString returns an empty string for
    ''' them.
    ''' </summary>
    Private Shared Function Literal_Cadena(Valor As Object) As String
        Dim Comilla As String = Chr(34)
        Return Comilla & Convert.ToString(Valor).Replace(Comilla, Comilla & Comilla) & Comilla
    End Function

    ''' <summary>
    ''' Loads the record selected in the list into the form's textboxes. It then refreshes grids,
    ''' runs the ACVFRM display actions and, when asked, processes unfilled ENL_ links.
    ''' </summary>
    Private Sub Copy_Dt_Mk(CompruebaEnlaces As Boolean, ActualizaSiempre As Boolean)
        Dim k, x As Short

        Dim Aux As String
        Dim Aux_Arr() As String

        ' A list with no DataSet, no table or no rows cancels the form, unless a cancel is already
        ' in progress.
        If Hay_Lista Then
            If ListaDs Is Nothing Then
                If Cancelando Then Exit Sub
                Cancelar()
                Exit Sub
            End If
            If ListaDs.Tables.Count = 0 Then
                MsgBox("Definición incorrecta de datos")
                If Cancelando Then Exit Sub
                Cancelar()
                Exit Sub
            End If
            If ListaDs.Tables(0).Rows.Count = 0 Then
                If Cancelando Then Exit Sub
                Cancelar()
                Exit Sub
            End If
        End If

        Rarena()

        ' Copiando_Dt_Mk stays True while fields are filled, and Select_Actual keeps the row
        ' condition for later use.
        Copiando_Dt_Mk = True
        Dim Reg_Cond As String = Registro_Cond()
        Select_Actual = Reg_Cond

        If Campos_Str = "" Then
            Rnormal()
            Copiando_Dt_Mk = False
            Exit Sub
        End If

        Dim F As String = Fic

        ' x counts read attempts, and only one retry with "*" is made. Campos_Str stays "*" for
        ' later calls.
        x = 1
        'BUCLE si cuando no hay registros no pilla los datos de la pantalla principal, reintenta pillar datos con campos = "*"
        'esto es porque si hay join no pilla los datos del formulario, no trae datos
        While 1

            Dt_Mk = Lee_Datos(F, Campos_Str, Reg_Cond, "", "", Cnn, Fic_Logicos, "")
            ' Deshabilita_Cambio_Grid is set back to False only on the branch where a table was
            ' returned.
            Deshabilita_Cambio_Grid = True '20/02/2013 Se crea porque si hay una consulta multiregistro y borro un registro se produce un ultimo aviso a la lista y no pilla dat4os del mk (por eso no pilla datos de grupos si hay condición) asi no lo hace 

            If Dt_Mk.Tables.Count = 0 Then
                Try
                    If x = 1 Then
                        x = x + 1
                        Campos_Str = "*"
                        Continue While
                    End If
                Catch ex As Exception
                    If Not Ejecutando_Tarea Then MsgBox("Sub Copy_Dt_Mk->" & ex.ToString)
                End Try
                MsgBox("Definición incorrecta de Datos")
            Else
                ' With zero rows the textboxes keep their old values, but grids and display
                ' actions still run.
                If Dt_Mk.Tables(0).Rows.Count > 0 Then

                    With Dt_Mk.Tables(0)

                        ' Every column except CampoRtf is copied into its textbox by name through
                        ' ITxt and then formatted by Edita_Texto. Cancel flags are cleared after
                        ' each field so one field's cancel does not carry to the next.
                        For j As Short = 0 To .Columns.Count - 1
                            If .Columns(j).ColumnName <> CampoRtf Then

                                MTxt(ITxt(.Columns(j).ColumnName)).Text = RCadena(.Rows(0).Item(j))
                                Edita_Texto(MTxt(ITxt(.Columns(j).ColumnName)))
                                If Cancela_Accion Then Cancela_Accion = False
                                If Cancela_Bot Then Cancela_Bot = False

                            End If
                        Next j

                        If CampoRtf <> "" Then
                            ' The RTF box is emptied first, so when the conversion throws (CStr of
                            ' DBNull does), it stays blank instead of showing the previous record.
                            MiRtf.Rtf = ""
                            Try
                                MiRtf.Rtf = CStr(.Rows(0).Item(CampoRtf))
                            Catch ex As Exception
                                If Not Ejecutando_Tarea Then MsgBox("Sub Copy_Dt_Mk->" & ex.ToString)
                            End Try
                        End If

                    End With

                End If

                Depura("      Ha copiado en los textos los datos del registro", False)

                Deshabilita_Cambio_Grid = False

                Actualiza_Grids(True, ActualizaSiempre)

                ' ACVFRM display actions from the form definition run after the grids are filled.
                ' Parts are taken from index 1, so Aux_Arr(0) is not run.
                Aux = Cadena(Fila_Frm(0).Item("ACVFRM"))
                If Aux <> "" Then
                    Depura("     #### PROCESA ACCIONES VISUALIZACION REGISTRO ACVFRM ####", False)
                    Aux_Arr = Get_Partes(Aux)
                    For j As Short = 1 To UBound(Aux_Arr)
                        Procesa_Acciones(Aux_Arr(j))
                    Next j
                    If Cancela_Accion Then Cancela_Accion = False
                    If Cancela_Bot Then Cancela_Bot = False
                End If

                'COMPRUEBA SI HAY ALGUN ENLAZAS(1-1) SIN RELLENAR PARA PROCESARLO
                If CompruebaEnlaces Then
                    ' For each ENL_ textbox whose text is not "1", the name is scanned from its
                    ' end for "_". Up to 10 characters after that point name the target textbox
                    ' for Haz_Enlazas. For example, "ENL_CLI_CODCLI" gives "CODCLI".
                    For J As Short = 0 To UBound(MTxt) - 1
                        If Mid(MTxt(J).Nombre, 1, 4) = "ENL_" Then
                            If MTxt(J).Text <> "1" Then
                                ' When the text after the last "_" is not a textbox, the scan
                                ' continues to earlier underscores. For example, "ENL_A_B" would
                                ' try "B" and then "A_B".
                                For k = Len(MTxt(J).Nombre) To 1 Step -1
                                    If Mid(MTxt(J).Nombre, k, 1) = "_" Then
                                        If Existe_Texto(Mid(MTxt(J).Nombre, k + 1, 10)) Then
                                            Haz_Enlazas(Texto(Mid(MTxt(J).Nombre, k + 1, 10)), True, False) 'cuando se activan los enlazas
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If

            End If
            Exit While
        End While

        ' These flags are reset on every path that reaches the loop, including a failed read.
        Copiando_Dt_Mk = False
        Listas_Ordenadas = ""
        Datos_ok = True
        Datos_ant = True
        Pantalla_Limpia = False
        Rnormal()


    End Sub

End Class
