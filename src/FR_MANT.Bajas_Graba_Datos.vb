Option Explicit On

Imports System.Data.SqlClient
Imports System.Math
Imports System.Management
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form
    'Declaración contenedores textos, diccionario botones 
    'Tabla que contiene la estructura derivada de la capa logica del fichero principal
    'DataSet con información de la consulta a mostrar en el resultado de listas
    '...............................................................................
    'Declaración para la información de los Grids a incluir
    'Comprobar si se ha pulsado el boton cancelar
    'Fecha y hora del momento en que se ha borrado, circuito en que se utiliza
    '(TPV,PDA), se desea que no se active contador en momento de borrado
    'Nombre del fichero a mantener,no tiene porque estar declarado en el directorio general,
    'si es encabezado de tablas en más de un registro de la invocación por parametros
    'Indica si el foco se encuenta en el enabled false de los datos cargados
    'Nombre último textbox (clave principal) rellenado
    'Identificador si es alta(true) o modificación(false)
    'Modo cuando se envia email, me indica si solo debe activar el modo consulta, o bien
    'puedo darlo de alta o modificarlo
    ' Variable de control para saber cuando el Detalle va en RichTextBox
    ' Variable de control para saber si se permite cancelar todo el registro al cancelar un Tab
#Disable Warning IDE1006 ' Estilos de nombres
#Enable Warning IDE1006 ' Estilos de nombres
#Region "Codigo Eventos Botones Standar"
    '================================================================
    'Bajas: Borrado de un registro de la tabla
    '================================================================
    Private Sub Bajas(ByVal WaccBot As String, ByVal Vacio_Docu As Boolean, ByVal NoPregunta As Boolean)
        ' With this company setting on, a user who has not clocked in cannot delete anything. This
        ' check runs before any permission check.
        If Empresa("IXNERIO") Then
            If Fichado_Inicio() Then
            Else
                MsgBox("Usuario " & Glo_Usu & ". Debe fichar inicio jornada. Operación cancelada.")
                Exit Sub
            End If
        End If
        'Declaracion de variables
        Dim Si_No As Short
        Dim Wfil() As DataRow
        Dim j As Short
        Dim Err As Boolean
        Dim Wcampo_Doc As String
        Dim Si_Borrado As Boolean
        Dim Wclav As String
        Dim Wcla As String
        Wclav = ""
        Wcla = ""

        ' Query-only users may still delete on screens contained in Pantallas_Baj. Emptying a
        ' document (Vacio_Docu) bypasses this check and the next one.
        If Permiso_Solo_Consultas AndAlso InStr(Pantallas_Baj, Pantalla) = 0 And Not Vacio_Docu Then
            MsgBox("El usuario " & Glo_Usu & " no tiene activada esta opción", vbSystemModal + vbCritical)
            Exit Sub
        End If
        If Pantallas_NoBaj <> "" Then
            ' When Pantallas_NoBaj is set, deletion is refused on every screen not contained in
            ' it.
            If InStr(Pantallas_NoBaj, Pantalla) = 0 And Not Vacio_Docu Then
                MsgBox("El usuario " & Glo_Usu & " no tiene activada esta opción", vbSystemModal + vbCritical)
                Exit Sub
            End If
        End If
        ' Only records whose USU or EMP field equals the current user can be deleted.
        ' Administrators are exempt, and the check applies only when the form has those fields.
        If Permiso_Solo_Mis_Documentos And Not Glo_EsAdmin Then
            If Existe_Texto("USU" & Fic) Then
                If Texto("USU" & Fic).Text <> Glo_Usu And Texto("USU" & Fic).Text <> Glo_Usu Then
                    MsgBox("Sólo puede eliminar sus " & Fi2Frm, vbSystemModal + vbCritical)
                    Exit Sub
                End If
            End If
            If Existe_Texto("EMP" & Fic) Then
                If Texto("EMP" & Fic).Text <> Glo_Usu And Texto("EMP" & Fic).Text <> Glo_Usu Then
                    MsgBox("Sólo puede eliminar sus " & Fi2Frm, vbSystemModal + vbCritical)
                    Exit Sub
                End If
            End If
        End If
        ' The time is taken before the confirmation, so it is set even when the user answers No.
        Cuando_Ha_Borrado = Date.Now
        If Not Vacio_Docu Then
            Titulo_Pantalla("Bajas")
        End If
        'Leer los datos en la tabla original, para que no se hayan modificado
        Llena_Campos()
        If NoPregunta Then
            ' Skipping the question behaves exactly as if the user had
            ' confirmed.
            Si_No = vbYes
        Else
            Si_No = MsgBox("¿Desea eliminar " & Fi1Frm & " " & Clave_Txt() & " ?", vbDefaultButton2 + vbYesNo + vbSystemModal)
        End If
        If Si_No = vbYes Then
            'Obtener los valores originales y borrar la fila
            Rarena()
            'ANTES de borrar el documento
            If WaccBot <> "" Then
                ' The caller's actions run before the form's AIBFRM actions, and both run before
                ' any line is removed.
                Procesa_Acciones(WaccBot)
            End If
            Wcampo_Doc = Cadena(Fila_Frm(0)!AIBFRM)
            If Wcampo_Doc <> "" Then
                Depura("     #### PROCESA ACCIONES ANTES DE BORRAR UN REGISTRO AIBFRM ####", False)
                Procesa_Acciones(Wcampo_Doc)
            End If
            Permite_Insertar_Linea = False
            ' Grids are numbered from 1. Lines are deleted before the header, and the first
            ' failing grid stops everything before Borra is called for the header.
            For j = 1 To Tot_Grids
                'Caso de que se haya determinado que en cabecera no se puede añadir o eliminar líneas, 
                'no se borran las líneas añadidas
                If Grid_Editable(j) And Grid(j).Bor <> "N" Then
                    Actualiza_Grid(j, True, "", True)
                    Bajas_Grid_Todo(j, Err)
                    If Err Then
                        Exit For
                    End If
                End If
            Next
            If Err Then
                Rnormal()
                MsgBox("No se borrará " & Fi1Frm & " " & Clave_Txt(), vbSystemModal)
                Permite_Insertar_Linea = True
                If Tab_Act() = 0 Then
                    Texto("LISCTR").Focus()
                    Lista.Select(Lista.CurrentRowIndex)
                End If
                Exit Sub
            End If
            Borra(Fic, Campos, Cnn, Clv.Tables(Fic), Si_Borrado, Fic_Logicos)
            Controla("Borra " & Pantalla & ". Registro : " & Clave_Txt_Textos())
            If Si_Borrado Then
                'Llamada a las acciones que realizaría la acción de Aceptar
                'AFBFRM
                Wcampo_Doc = Cadena(Fila_Frm(0)!AFBFRM)
                If Wcampo_Doc <> "" Then
                    Depura("     #### PROCESA ACCIONES DESPUES DE BORRAR UN REGISTRO AFBFRM ####", False)
                    Procesa_Acciones(Wcampo_Doc)
                End If
                Permite_Insertar_Linea = True
                ' In insert mode the list is left untouched.
                If Not Es_Alta Then
                    '20171031
                    Dim Err_Clv As Boolean
                    Dim Clvtxt As String
                    Err_Clv = False
                    Clvtxt = ""
                    Condicion_Clave(Err_Clv, Wclav, Wcla, Clvtxt, True)
                    ' With no key condition, the list's current row is removed, so the current
                    ' cell must still point to the deleted record. With a condition, the first
                    ' matching row is removed, and none means no change.
                    If Wclav = "" Then
                        ' Se borra lista por la fila actual que es indice por la que trabajamos
                        ListaDs.Tables(0).Rows.Remove(ListaDs.Tables(0).Rows(Lista.CurrentCell.RowNumber))
                    Else
                        Wfil = ListaDs.Tables(0).Select(Wclav)
                        If UBound(Wfil) <> -1 Then
                            ListaDs.Tables(0).Rows.Remove(Wfil(0))
                        End If
                    End If
                    Lista.Refresh()
                    Registro()
                    ' Fields are copied from the list only if rows remain.
                    If ListaDs.Tables(0).Rows.Count > 0 Then
                        Copy_Dt_Mk(True, True)
                        If Tab_Act() = 0 Then
                            Texto("LISCTR").Focus()
                            Lista.Select(Lista.CurrentRowIndex)
                        End If
                    End If
                    Titulo_Pantalla("Consultar")
                End If
                'AACFRM
                Wcampo_Doc = Cadena(Fila_Frm(0)!AACFRM)
                If Wcampo_Doc <> "" Then
                    Depura("     #### PROCESA ACCIONES AL ACTUALIZAR LA LISTA AACFRM ####", False)
                    Procesa_Acciones(Wcampo_Doc)
                End If
            Else
                MsgBox("No se pudo borrar " & Fi1Frm & " " & Clave_Txt_Textos(), vbSystemModal)
                Permite_Insertar_Linea = True
            End If
            Rnormal()
        End If
    End Sub
    ''' <summary>
    ''' Deletes every stored line of grid GridNum. It stops at the first line Borra cannot delete
    ''' and reports this through Ha_Fallado_Linea.
    ''' </summary>
    Private Sub Bajas_Grid_Todo(ByVal GridNum As Short, ByRef Ha_Fallado_Linea As Boolean)
        Dim i As Short
        Dim Wacc As String
        Dim Campos_Grid_Borra As DataTable
        Dim RowGrid_Borra As DataRow
        Dim Si_Borrado As Boolean
        Dim Fic_Grid As String

        Borrando_Grid = True

        Ha_Fallado_Linea = False
        Fic_Grid = Grid(GridNum).Fic
        If GridDs(GridNum).Tables.Count <> 0 Then
            If GridDs(GridNum).Tables(0).Rows.Count <> 0 Then
                Grid(GridNum).CurrentRowIndex = 0
            End If
            For Each RowGrid_Borra In GridDs(GridNum).Tables(0).Rows
                'Preparar parámetro con una fila correcta, para pasar a la función Borra
                Campos_Grid_Borra = GridDs(GridNum).Tables(0).Clone()
                Campos_Grid_Borra.Rows.Add(Campos_Grid_Borra.NewRow)
                For i = 0 To GridDs(GridNum).Tables(0).Columns.Count - 1
                    Campos_Grid_Borra.Rows(0).Item(i) = RowGrid_Borra.Item(i)
                Next i
                ' Rows still in the Added state are skipped: Borra is not called for them and they
                ' are not deleted here.
                If RowGrid_Borra.RowState <> DataRowState.Added Then
                    Borra(Fic_Grid, Campos_Grid_Borra, Cnn, Clv.Tables(Fic_Grid), Si_Borrado, Fic_Logicos)
                    If Si_Borrado Then
                        ' For a row that is not in the Added state, Delete only marks it as
                        ' Deleted and leaves it in the collection, so the For Each over Rows keeps
                        ' enumerating.
                        RowGrid_Borra.Delete()
                        'Llamada a las acciones que realizaría la acción de Aceptar
                        'AFBFRM
                        Wacc = Grid(GridNum).Acm
                        If Wacc <> "" Then
                            Procesa_Acciones(Wacc)
                            ' The extra line functions run when the actions contain ACTLIN-DCT or
                            ' ACTLIN-DPT, or any ACTLIN- when not on SqlServer. They receive the
                            ' deleted line and an empty copy of the grid structure.
                            If InStr(Wacc, "ACTLIN-DCT") > 0 Or InStr(Wacc, "ACTLIN-DPT") > 0 Or (InStr(Wacc, "ACTLIN-") > 0 And Not SqlServer) Then
                                Dim Campos_Grid_Alg As DataTable
                                Campos_Grid_Alg = Campos_Grid(GridNum).Clone
                                Procesa_Funciones_ActLin(Wacc, Campos_Grid_Borra, Campos_Grid_Alg, GridNum)
                            End If
                        End If
                    Else
                        Ha_Fallado_Linea = True
                        MsgBox("Se interrumpió el borrado de " & Grid(GridNum).Nombre, vbSystemModal)
                        Exit For
                    End If
                End If
            Next
            ' With every line gone the grid has no row to unselect when it is read again (Actualiza_Grid).
            If Not Ha_Fallado_Linea Then Ultima_Row_Grid(GridNum) = -1
            Borrando_Grid = False
        End If
    End Sub
    Private Sub Bajas_Grid_Linea(ByVal NomGrid As String, ByVal Automatico As Boolean)
        'Fic_Grid, contenedor de la ruta a tratar, Note que puede no ser el previsto si se
        'accede a través de navegador de la estructura de directorios
        Dim Wopc As Short
        'Condición de busqueda de la línea
        Dim Wclav As String
        Dim Hay_Encontrado As Boolean
        Dim Sin_Lineas As Boolean
        Dim GridNum As Short
        Dim Wacc As String
        Dim Wpase As String
        Dim Campos_Grid_Alg As DataTable
        Dim Fic_Grid As String
        Dim Wconc As String
        ' Reset first so that the early exits leave the flag False.
        Borrando_Linea_Grid = False
        If Nada(NomGrid, False) Then Exit Sub
        GridNum = Gi(NomGrid)
        ' Assumes the grid table exists. Nothing happens on an empty grid.
        If GridDs(GridNum).Tables(0).Rows.Count = 0 Then Exit Sub
        ' While the save button exists but is disabled, no line can be deleted.
        If Existe_Boton("HER-GRA") Then
            If Not Boton("HER-GRA").Enabled Then
                Exit Sub
            End If
        End If
        Borrando_Linea_Grid = True
        Llena_Campos_Detalle(GridNum)
        Fic_Grid = Grid(GridNum).Fic
        Sin_Lineas = False
        If Not Grid_Borrable(GridNum) Then
            MsgBox("No está permitido borrar líneas de " & NomGrid, vbSystemModal)
            ' With vbNo the deletion below is skipped and focus returns to the grid list.
            Wopc = vbNo
        ElseIf Not Automatico AndAlso (Grid(GridNum).Ins = "N" Or Not Grid_Editable(GridNum)) Then
            MsgBox("No está permitido borrar líneas de " & NomGrid, vbSystemModal)
            Wopc = vbNo
        ElseIf Not Automatico Then
            Wopc = vbNo
            Wpase = Grid(GridNum).Pa2
            ' An empty Pa2 or "*" means no password is asked. A wrong answer keeps Wpase
            ' non-empty, so Wopc stays vbNo and nothing is deleted, with no further message. The
            ' development flags accept any input.
            If Wpase <> "" And Wpase <> "*" Then
                'Pues ahora lo pide
                If InputBox("Introduzca el password " & NomGrid, "Eliminar línea de " & NomGrid) = Wpase Or (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                    Wpase = ""
                End If
            End If
            If Wpase = "" Then
                ' A grid with no file is not backed by a table, so the line is only removed from
                ' memory below.
                If Fic_Grid = "" Then
                    Wopc = MsgBox("¿Desea eliminar línea actual de " & NomGrid & " ?" & vbCrLf & vbCrLf & Datos_Linea_Grid(GridNum), vbSystemModal +
                        vbYesNo + vbDefaultButton2)

                ElseIf Pantalla = "U-PES-FAB" Then
                    Wconc = Procesa_Funcion("(FUN-PIDE-DATOS=TPV-TAC-SN|" &
                            "(FUN-ASIGNACION=TITULO|" & "ELIMINAR LÍNEA)" &
                            "(FUN-ASIGNACION=MENSAJE|" & "¿Eliminar línea " & NomGrid & ": " & Clave_Txt_Grid(GridNum) & " ?" &
                                vbCrLf & vbCrLf & Datos_Linea_Grid(GridNum) & ")||)")
                    ' Only "S" from the prompt confirms the deletion.
                    If Wconc <> "S" Then
                        Wopc = vbNo
                    Else
                        Wopc = vbYes
                        If Grid_Insert(GridNum) Then
                            Cancela_Detalle(GridNum, "")
                        End If
                    End If
                Else
                    Wopc = MsgBox("¿Desea eliminar línea " & NomGrid & ": " & Clave_Txt_Grid(GridNum) & " ?" & vbCrLf & vbCrLf & Datos_Linea_Grid(GridNum),
                vbSystemModal + vbYesNo + vbDefaultButton2)
                End If
            End If
        Else
            ' Automatic deletions skip both the confirmation and the password.
            Wopc = vbYes
        End If
        If Wopc = vbYes Then
            'Llamada a las acciones que realizaría la acción de Aceptar
            If Not Grid_Insert(GridNum) Then
                If Fic_Grid = "" Then
                    Hay_Encontrado = True
                Else
                    Borra(Fic_Grid, Campos_Grid(GridNum), Cnn, Clv.Tables(Fic_Grid), Hay_Encontrado, Fic_Logicos)
                End If

                If Hay_Encontrado Then
                    Wclav = Condicion_Detalle(GridNum)
                    Dim Wfil() As DataRow
                    ' The same rule as for the main list: the current row, or the first row
                    ' matching the line's condition.
                    If Wclav = "" Then
                        GridDs(GridNum).Tables(0).Rows.Remove(GridDs(GridNum).Tables(0).Rows(Grid(GridNum).CurrentCell.RowNumber))
                        'Refresco el grid y en el enfoca_línea_grid compruebo si no quedan líneas y llamo a la función oportuna.

                    Else
                        Wfil = GridDs(GridNum).Tables(0).Select(Wclav)
                        If UBound(Wfil) <> -1 Then
                            GridDs(GridNum).Tables(0).Rows.Remove(Wfil(0))
                        End If
                    End If
                    Grid(GridNum).Refresh()
                    'Si no hay líneas en el grid, llamo a Activa_Primer_Campo_Grid
                    If GridDs(GridNum).Tables(0).Rows.Count = 0 Then
                        Sin_Lineas = True
                    End If
                    Edita_linea(GridNum)
                    'Llamada a las acciones que realizaría la acción de Aceptar
                    'AFBFRM
                    Wacc = Grid(GridNum).Acm
                    If Wacc <> "" Then
                        Procesa_Acciones(Wacc)
                        If InStr(Wacc, "ACTLIN-DCT") > 0 Or InStr(Wacc, "ACTLIN-DPT") > 0 Or (InStr(Wacc, "ACTLIN-") > 0 And Not SqlServer) Then
                            Campos_Grid_Alg = Campos_Grid(GridNum).Clone
                            Procesa_Funciones_ActLin(Wacc, Campos_Grid(GridNum), Campos_Grid_Alg, GridNum)
                        End If
                    End If
                    'AACGRM
                    Wacc = Grid(GridNum).Aac
                    If Wacc <> "" Then
                        Procesa_Acciones(Wacc)
                    End If
                    If Sin_Lineas Then
                        Activa_Primer_Campo_Grid(GridNum)
                    Else
                        Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
                        Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)

                    End If
                End If
            Else
                Cancela_Detalle(GridNum, "")
            End If
        Else
            Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
            If Grid(GridNum).CurrentRowIndex > -1 Then
                Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)
            End If
        End If
        Borrando_Linea_Grid = False
    End Sub
    ''' <summary>
    ''' Returns True once the header is saved, including when it leaves early for another phase or a
    ''' closing form.
    ''' </summary>
    Private Function Graba_Datos(ByVal Wacc As String) As Boolean
        Dim Si_Grabado As Boolean
        Dim Wfase, Wioc As String
        Dim Wsql As String
        Dim i, Wlinea As Short
        Dim Wtexto As MiTextbox
        Dim aux As Boolean
        Dim Cgg As Boolean

        Grabando_Datos = True
        ' If the save control is disabled, nothing is saved and the function returns False.
        If Not Me.Controls(Ind_Gra).Enabled Then
            Grabando_Datos = False
            Exit Function
        End If
        ' Moving focus to the form and pumping messages lets the leave and validation events of
        ' the control being edited run before the fields are checked.
        Me.Focus()
        Application.DoEvents()
        If Not Campos_Ok(True) Then
            If Ultimo_Txt <> "" Then
                Texto(Ultimo_Txt).Focus()
            End If
            Grabando_Datos = False
            Exit Function
        End If
        ' Line messages are suppressed while the actions run.
        No_Mensaje_Linea_Ok = True
        Dim WAAGFRM As String
        WAAGFRM = Cadena(Fila_Frm(0)!AAGFRM)
        If WAAGFRM <> "" Then
            Depura("AAGFRM:" & WAAGFRM, False)
            Procesa_Acciones(WAAGFRM)
        End If
        No_Mensaje_Linea_Ok = False

        If Cancela_Accion Then
            Cancela_Accion = False
            Graba_Datos = False
            Grabando_Datos = False
        ElseIf Cancela_Bot Then
            Cancela_Bot = False
            Graba_Datos = False
            Grabando_Datos = False
        Else
            ' The fields are checked again only when AAGFRM actions have run, because those
            ' actions can change field values.
            If Not WAAGFRM = "" Then
                If Not Campos_Ok(True) Then
                    Grabando_Datos = False
                    Exit Function
                End If
            End If
            ' Only phase 1 of an insert saves with "A". From phase 2 on, and for any modification,
            ' the fase is "S".
            If Fas_Bot(IBot("HER-GRA")) = 1 Then
                If Es_Alta Then
                    Wfase = "A"
                Else
                    Wfase = "S"
                End If
            Else
                Wfase = "S"
            End If
            No_Mensaje_Linea_Ok = True
            Depura("Graba_Grids en Graba", False)
            ' Detail grids are saved before the header and again after the after-save actions.
            ' Llena_Campos then reloads the header fields.
            Graba_Grids("")
            Llena_Campos()
            ' A pending first line has written the header (Graba_Detalle): it is only updated now.
            If Fas_Bot(IBot("HER-GRA")) > 1 Then Wfase = "S"
            No_Mensaje_Linea_Ok = False
            For i = 1 To Tot_Grids
                If Ultima_Row_Grid(i) <> -1 And Grid(i).CurrentRowIndex <> -1 Then
                    Grid(i).Select(Ultima_Row_Grid(i))
                End If
            Next
            ' For U-CFG, Haz_Susti_Tablas is switched off only for the duration of Graba and
            ' restored right after.
            If Pantalla = "U-CFG" Then
                Cgg = Haz_Susti_Tablas
                Haz_Susti_Tablas = False
            End If

            Graba(Fic, Campos.Rows(0), Wfase, Cnn, Si_Grabado, "", "", Fic_Logicos, "", "")
            If Pantalla = "U-CFG" Then
                Haz_Susti_Tablas = Cgg
            End If
            If CampoRtf <> "" Then
                ' Single quotes are doubled so the RTF text stays inside one SQL string literal.
                Wsql = "UPDATE " & Fic & " SET " & CampoRtf & " = '" & Replace(MiRtf.Rtf, "'", "''") & "' " &
                       "WHERE " & Condicion_Fic(Fic, Campos, Clv.Tables(Fic))
                Sql(Wsql, "", aux, True)
            End If

            If Not Si_Grabado Then
                Graba_Datos = False
                Resalta_Msg2()
                Me.Msg2.Text = "<< AVISO >> *** " & Fi1Frm & " " & Clave_Txt_Textos() & " no se pudo grabar ***"
                If Ultimo_Txt <> "" Then
                    Texto(Ultimo_Txt).Focus()
                End If
                Grabando_Datos = False
                If Es_Modi Then
                    ' For these document files, a failed modification cancels the edit and unlocks
                    ' the document.
                    If InStr("CRC,CPC,CAC,CFC,CRP,CPP,CAP,CFP", Fic) > 0 Then
                        Cancelar()
                        DesBloquea_Doc(Fic, Texto("DOC" & Fic).Text, Texto("TIP" & Fic).Text, Texto("NUM" & Fic).Text, Glo_Usu, False, TextoText("SER" & Fic))
                        Procesa_Funcion("(FUN-REFRES-DAT=)")
                    End If
                End If

                Exit Function
            Else
                If Es_Alta Then
                    Controla("Graba (altas) " & Pantalla & ". Registro : " & Clave_Txt_Textos())
                Else
                    Controla("Graba (modif) " & Pantalla & ". Registro : " & Clave_Txt_Textos())
                End If
            End If
            If Not Si_Grabado And Wfase = "A" Then
                If Existe_Clave() Then
                    MTxt(ITxt(Ultimo_Campo_Clave)).Focus()
                    Resalta_Msg2()
                    Me.Msg2.Text = "*** " & Fi1Frm & " " & Clave_Txt_Textos() & " ya existente ***"
                    Grabando_Datos = False
                    Exit Function
                End If
            End If
            Graba_Datos = True
            ' Multi-phase insert. The actions return the next step. Any result other than
            ' FIN-FASES raises the HER-GRA phase counter and leaves with True without finishing
            ' the insert. FIN-FASES resets the counter to 1.
            If Es_Alta And InStr(Wacc, "SI-ES-FASE") > 0 Then
                Wioc = Procesa_Acciones(Wacc)
                If Cancela_Bot Then
                    Depura("Cancela_Bot en Graba", False)
                    Cancela_Bot = False
                    Graba_Datos = False
                    Grabando_Datos = False
                    Exit Function
                ElseIf Wioc <> "FIN-FASES" And Wioc <> "(FIN-FASES)" Then
                    Fas_Bot(IBot("HER-GRA")) = 1 + Fas_Bot(IBot("HER-GRA"))
                    Depura("Una fase más HER-GRA: " & CStr(Fas_Bot(IBot("HER-GRA"))), False)
                    Grabando_Datos = False
                    Exit Function
                Else
                    Fas_Bot(IBot("HER-GRA")) = 1
                End If
            ElseIf Wacc <> "" Then
                Depura("      GRABA_DATOS ---> Acciones de llamada : " & Wacc, False)
                Procesa_Acciones(Wacc)
            End If

            Quita_Campos_Modi()
            Dim WADGFRM As String
            WADGFRM = Cadena(Fila_Frm(0)!ADGFRM)

            If WADGFRM <> "" Then
                Depura("      ADGFRM:" & WADGFRM, False)
                Procesa_Acciones(WADGFRM)
                ' The ADGFRM actions can close the form. In that case the function leaves at once,
                ' still returning True.
                If Me.Saliendo Then
                    Grabando_Datos = False
                    Exit Function
                End If
            End If

            Titulo_Pantalla("")

            Graba_Grids("")
            Datos_ant = True

            Dim WAFAFRM As String
            If Es_Alta Then
                ' The insert is finished: the next one starts at phase 1 again.
                Fas_Bot(IBot("HER-GRA")) = 1
                WAFAFRM = Cadena(Fila_Frm(0)!AFAFRM)
                If WAFAFRM <> "" Then
                    Depura("     #### PROCESA ACCIONES AL FINALIZAR UN ALTA AFAFRM ####", False)
                    Procesa_Acciones(WAFAFRM)
                    ' The AFAFRM actions can leave insert mode. In that case the screen is not
                    ' reset for a new insert.
                    If Not Es_Alta Then
                        Grabando_Datos = False
                        Exit Function
                    End If
                End If
                '==============================

                If Not Enviando Then
                    Mk_Enabled(True)
                    Scr_Init(True, False)
                    Scr_Defecto()
                    Enfoque_Defecto(False, "")
                    'AIAFRM
                    Wacc = Cadena(Fila_Frm(0)!AIAFRM)
                    If Wacc <> "" Then
                        Depura("     #### PROCESA ACCIONES AL INICIO DE CADA ALTA AIAFRM ####", False)
                        Procesa_Acciones(Wacc)
                    End If
                End If
            Else
                'Tb_Consulta actualiza los datos de ListaDs con "SELECT *", para cargar los grids
                Es_Modi = False
                Tb_Consulta()

                Registro()
                Mk_Enabled(False)
                Lista.ReadOnly = False
                ' Lo podría hacer en Refresca_Datos_Menos
                For i = 0 To ListaDs.Tables(0).Columns.Count - 1
                    ' Only columns named after the main file are copied back, with the file name
                    ' sitting two characters before the end. With Lfic 3, Fic "CLI" and column
                    ' "NOMCLI01", this gives 8 - 3 - 1 = 4, and Mid from position 4 for 3
                    ' characters yields "CLI". A name no longer than Lfic + 1 gives Wlinea <= 0
                    ' and is skipped.
                    Wlinea = Len(ListaDs.Tables(0).Columns(i).ColumnName) - Lfic - 1
                    If Wlinea > 0 Then
                        If Mid(ListaDs.Tables(0).Columns(i).ColumnName, Wlinea, Lfic) = Fic Then
                            If Campos.Columns.IndexOf(ListaDs.Tables(0).Columns(i).ColumnName) <> -1 Then
                                Wtexto = Texto(ListaDs.Tables(0).Columns(i).ColumnName)
                                If Wtexto.Tip = "F" Then
                                    'Si_Integro realizo la primera llamada a le función Copy_Dt_Mk(False) para
                                    'mostrar los datos del registro y rellenar el control formulario de debajo del
                                    'grid con la información del grid. Si la fecha está en blanco lo actualizo para no
                                    'machacar un campo fecha con la fecha actual, en el caso de que no se cargue la
                                    'fecha de la lista en el control formulario.
                                    If Not Nada(Wtexto.Text, False) Then
                                        Lista(Lista.CurrentCell.RowNumber, i) = Wtexto.Text
                                    End If
                                Else
                                    Lista(Lista.CurrentCell.RowNumber, i) = Wtexto.Text
                                End If
                            End If

                        End If
                    End If
                Next
                ' The list is editable only while the saved values are copied into it.
                Lista.ReadOnly = True
                Enfoca_Lista()
                'AACFRM
                Wacc = Cadena(Fila_Frm(0)!AACFRM)
                If Wacc <> "" Then
                    Depura("     #### PROCESA ACCIONES AL ACTUALIZAR LA LISTA AACFRM ####", False)
                    Procesa_Acciones(Wacc)
                End If
            End If
            If Not Es_Alta Then
                Permite_ActivaTab_Teclado = True
            End If
            Enfoque_Defecto(False, "GRABANDO")
            Ultimo_Txt_Clickeado = ""
            Grabando_Datos = False
        End If
    End Function
    Private Sub MovePrevious_Detalle(ByVal GridNum As Short, ByVal Enfoca As Boolean)
        If GridDs(GridNum).Tables.Count = 0 Then Exit Sub
        ' On the first row the selection stays put. The position message is shown only if the grid
        ' is visible.
        If Grid(GridNum).CurrentRowIndex = 0 Then
            Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)
            Normal_Msg2()
            If Grid(GridNum).Visible Then
                Me.Msg2.Text = "Primera línea ### " & Grid(GridNum).Nombre & " ### " & Grid(GridNum).CurrentRowIndex + 1 & " de " & GridDs(GridNum).Tables(0).Rows.Count
            End If
        Else
            ' A warning (<< AVISO >>) stays on screen; any other message is cleared.
            If InStr(Me.Msg2.Text, "<< AVISO >>") = 0 Then
                Normal_Msg2()
                Me.Msg2.Text = ""
            End If
            If Grid(GridNum).CurrentRowIndex <> -1 Then
                Grid(GridNum).UnSelect(Grid(GridNum).CurrentRowIndex)
                Grid(GridNum).CurrentRowIndex = Grid(GridNum).CurrentRowIndex - 1
                ' Line numbers are shown 1-based: row index 4 reads "Línea 5 de N".
                Me.Msg2.Text = "### " & Grid(GridNum).Nombre & " ### Línea " & Grid(GridNum).CurrentRowIndex + 1 & " de " & GridDs(GridNum).Tables(0).Rows.Count
            End If
        End If
        If Enfoca Then Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
    End Sub
#End Region

End Class
