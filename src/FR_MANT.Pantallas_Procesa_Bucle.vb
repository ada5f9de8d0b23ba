' Copies and refreshes screen definitions kept in the CONFIG.MDB database, and runs a list of
' actions once for each row of a dataset. Copiar_Pantalla replaces the target screen completely:
' it deletes its FRM record and its rows in eight element tables, then re-inserts the source rows
' after text replacements. Actualizar_Pantalla only adds the source elements the target lacks, and
' keeps target rows marked 'B'. Enable_Cuadro links a textbox's read-only state to a frame.
' Procesa_Bucle chooses a dataset, sets Fila_Comun to each row in turn and passes every action
' part to Procesa_Funcion, with Procesando_Bucle set while the loop runs.
#Region "Imports"

Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing

#End Region

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"
#End Region

#Region "WAPPS - Mantenimiento de pantallas"

    ''' <summary>
    ''' Pi and Pf are the source and target screen names, Fi and Ff a second text pair swapped in
    ''' values, and Ci1/Cf1 to Ci3/Cf3 up to three optional extra replacement pairs.
    ''' </summary>
    Private Sub Copiar_Pantalla(Pi As String, Fi As String, Pf As String, Ff As String, Cli_Pro As Boolean, Gen_Cli As Boolean, Automatic As Boolean, Ci1 As String, Cf1 As String, Ci2 As String, Cf2 As String, Ci3 As String, Cf3 As String)
        ' A target of "M-XXX" is rejected with a message before any delete runs.
        If Pf = "M-XXX" Then
            MsgBox("Debe especificar la pantalla final")
            Exit Sub
        End If

        Dim Ds_A As DataSet, Row_A As DataRow, I As Short, J As Short, Tabla As String, Leer As Boolean
        Dim Tabla_Nom As String, Actua As Boolean, Modif As Boolean, Valor As Object

        ' Both names must pass Nada as non-empty; otherwise the method does nothing.
        If Not Nada(Pi) And Not Nada(Pf) Then
            Msg1.Text = Pi & " ---> " & Pf
            Mensaje_Ayuda = ""
            iMensaje_Ayuda = 0
            Tabla_Nom = Genera_Cnn("CONFIG.MDB")

            ' COMPRUEBO SI EXISTE LA PANTALLA FINAL, SI RESPONDE SI BORRARÁ PARA DEJAR LA IGUAL QUE EL ORIGEN
            Ds_A = Sel("SELECT * FROM FRM WHERE NOMFRM = """ & Pf & """", , Tabla_Nom)
            ' The copy goes ahead when the target does not exist, when Automatic is set, when the
            ' user name starts with "TAREAS", or when the user answers Yes (No is the default
            ' button). OrElse ensures Rows(0) is only read when the target exists.
            If Ds_A.Tables(0).Rows.Count = 0 OrElse Not (Not Automatic And Mid(Glo_Usu, 1, 6) <> "TAREAS") OrElse vbYes = MsgBox("AVISO IMPORTANTE. La pantalla " & Pf & "  " & Trim(Ds_A.Tables(0).Rows(0).Item("TITFRM")) & " ya existe. ¿Desea eliminarla? ", vbDefaultButton2 + vbYesNo) Then

                ' BORRAMOS FINAL
                Sql("DELETE FROM FRM WHERE NOMFRM = """ & Pf & """", Genera_Cnn("CONFIG.MDB"))

                ' COPIAMOS INICIAL A FINAL
                Ds_A = Sel("SELECT * FROM FRM WHERE NOMFRM = """ & Pi & """", , Tabla_Nom)
                ' Every column of the source FRM row is rewritten through Cadena, with no check on
                ' the column type.
                For Each Row_A In Ds_A.Tables(0).Rows
                    QuitarNulos(Row_A)

                    For I = 0 To Row_A.Table.Columns.Count - 1

                        Actua = True

                        If Actua Then
                            ' CAMBIAMOS PANTALLA
                            Row_A.Item(I) = Replace(Cadena(Row_A.Item(I)), Pi, Pf)


                            ' The Fi-to-Ff swap runs only if, after the screen rename, the value
                            ' lacks Pf or lacks Ff. With Pi "M-CLI", Pf "M-PRO", Fi "CLI", Ff
                            ' "PRO": "M-CLI" becomes "M-PRO", which holds both, so it is left
                            ' alone; "CLIENTE" holds neither and becomes "PROENTE".
                            If InStr(Cadena(Row_A.Item(I)), Pf) = 0 Or InStr(Cadena(Row_A.Item(I)), Ff) = 0 Then
                                Row_A.Item(I) = Replace(Cadena(Row_A.Item(I)), Fi, Ff)
                            End If

                            ' CAMBIAMOS CADENA
                            If Not Nada(Ci1) Then
                                Row_A.Item(I) = Replace(Cadena(Row_A.Item(I)), Ci1, Cf1)
                            End If

                            If Not Nada(Ci2) Then
                                Row_A.Item(I) = Replace(Cadena(Row_A.Item(I)), Ci2, Cf2)
                            End If

                            If Not Nada(Ci3) Then
                                Row_A.Item(I) = Replace(Cadena(Row_A.Item(I)), Ci3, Cf3)
                            End If
                        End If

                    Next

                    QuitarNulos(Row_A, , False)
                    Graba("FRM", Row_A, , Tabla_Nom)

                Next

                ' VOY ACTUALIZANDO TABLAS
                Tabla = ""
                ' Each element table names its columns with the table name as suffix (FRMLBL,
                ' NOMLBL, ...), so the SQL is built by concatenating Tabla.
                For I = 1 To 8
                    If I = 1 Then Tabla = "LBL"
                    If I = 2 Then Tabla = "LIS"
                    If I = 3 Then Tabla = "TXT"
                    If I = 4 Then Tabla = "BOT"
                    If I = 5 Then Tabla = "CUA"
                    If I = 6 Then Tabla = "GRA"
                    If I = 7 Then Tabla = "DIV"
                    If I = 8 Then Tabla = "CSS"

                    ' BORRAMOS FINAL
                    Sql("DELETE FROM " & Tabla & " WHERE FRM" & Tabla & " = """ & Pf & """", Genera_Cnn("CONFIG.MDB"))

                    ' COPIAMOS INICIAL A FINAL
                    Ds_A = Sel("SELECT * FROM " & Tabla & " WHERE FRM" & Tabla & " = """ & Pi & """", , Tabla_Nom)
                    For Each Row_A In Ds_A.Tables(0).Rows
                        QuitarNulos(Row_A)

                        For J = 0 To Row_A.Table.Columns.Count - 1
                            ' Only string values are rewritten; other types are copied unchanged.
                            If Row_A.Item(J).GetType().ToString = "System.String" Then
                                Actua = True
                                ' Values containing "=#DEST1" are kept exactly as in the source.
                                If InStr(Row_A.Item(J), "=#DEST1") > 0 Then Actua = False

                                ' VD(n) PARA CLIENTES O VA(n) PARA PROVEEDOR
                                If Tabla = "BOT" AndAlso ((InStr(Row_A.Item("NOM" & Tabla), "VD2") > 0 Or InStr(Row_A.Item("NOM" & Tabla), "VA2") > 0) And Row_A.Table.Columns(J).ColumnName = "ACCBOT") Then
                                    Row_A.Item(J) = Cadena(Replace(Row_A.Item(J), "@VD0" & Fi, "@VD0" & Ff))
                                    Row_A.Item(J) = Cadena(Replace(Row_A.Item(J), "@VD1" & Fi, "@VD1" & Ff))
                                    Row_A.Item(J) = Cadena(Replace(Row_A.Item(J), "@VD2" & Fi, "@VD2" & Ff))
                                    Row_A.Item(J) = Cadena(Replace(Row_A.Item(J), "@VA0" & Fi, "@VA0" & Ff))
                                    Row_A.Item(J) = Cadena(Replace(Row_A.Item(J), "@VA1" & Fi, "@VA1" & Ff))
                                    Row_A.Item(J) = Cadena(Replace(Row_A.Item(J), "@VA2" & Fi, "@VA2" & Ff))
                                    Actua = False
                                End If


                                If Actua Then
                                    ' CAMBIAMOS PANTALLA
                                    Row_A.Item(J) = Cadena(Replace(Cadena(Row_A.Item(J)), Pi, Pf))

                                    ' Same rule as for FRM: Fi is swapped only when the value
                                    ' lacks Pf or Ff after the screen rename.
                                    If InStr(Cadena(Row_A.Item(J)), Pf) = 0 Or InStr(Cadena(Row_A.Item(J)), Ff) = 0 Then
                                        Row_A.Item(J) = Cadena(Replace(Cadena(Row_A.Item(J)), Fi, Ff))
                                    End If

                                    If Tabla <> "GRA" Then
                                        ' Traces each rewritten column except those of GRA rows.
                                        Debug.Print(Tabla & "." & Row_A.Item("NOM" & Tabla) & "." & Row_A.Table.Columns(J).ColumnName)
                                    End If

                                    ' CAMBIAMOS CADENA
                                    If Not Nada(Ci1) Then
                                        Row_A.Item(J) = Replace(Cadena(Row_A.Item(J)), Ci1, Cf1)
                                    End If

                                    If Not Nada(Ci2) Then
                                        Row_A.Item(J) = Replace(Cadena(Row_A.Item(J)), Ci2, Cf2)
                                    End If

                                    If Not Nada(Ci3) Then
                                        Row_A.Item(J) = Replace(Cadena(Row_A.Item(J)), Ci3, Cf3)
                                    End If
                                End If
                            End If
                        Next

                        Modif = True
                        ' I = 3 is TXT. The listed NOMTXT rows are not written, so after the
                        ' earlier delete those fields are absent from the target.
                        If I = 3 Then
                            If Row_A.Item("NOM" & Tabla) = "GARCRP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "GARCPP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "GARCAP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "GARCFP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "HORCRP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "HORCPP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "HORCAP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "HORCFP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "HOECRP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "HOECPP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "HOECAP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "HOECFP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "OPECRP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "OPECPP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "OPECAP" Then Modif = False
                            If Row_A.Item("NOM" & Tabla) = "OPECFP" Then Modif = False
                        End If

                        If Modif Then
                            QuitarNulos(Row_A, , False)
                            Graba(Tabla, Row_A, , Tabla_Nom)
                        End If
                    Next
                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' Merges elements from Pi into Pf: target rows not marked 'B' are deleted and re-created from
    ''' the source, while 'B' rows stay and block source rows with the same key.
    ''' </summary>
    Private Sub Actualizar_Pantalla(Pi As String, Pf As String)


        Dim Ds_A As DataSet, Row_A As DataRow, I As Short, K As Short, Tabla As String, Leer As Boolean
        Dim Tabla_Nom As String, Actua As Boolean, Modif As Boolean, Valor As Object
        Dim Ds As DataSet, Strsql As String

        Dim Es_Cadena As String
        Dim Cam_Coma() As String
        Dim J As Short

        Dim Cam1 As String, Cam2 As String
        ' Partes(0) stays empty; replacement pairs start at index 1, matching the loop below.
        Dim Partes(0) As String
        Tabla = ""

        ' AMPLIAMOS LAS CADENAS DE CAMBIO PARA WAPP-020
        If Pf = "WAPP-020" Then
            ' Each pair is "from,to". Order matters: "GLO_CLIENTE" first becomes "GLO_FALLERO"
            ' through the first pair, then the third pair turns it back into "GLO_CLIENTE".
            ReDim Preserve Partes(UBound(Partes) + 1)
            Partes(UBound(Partes)) = "CLIENTE,FALLERO"

            ReDim Preserve Partes(UBound(Partes) + 1)
            Partes(UBound(Partes)) = "ARTÍCULO,CONCEPTO"

            ReDim Preserve Partes(UBound(Partes) + 1)
            Partes(UBound(Partes)) = "GLO_FALLERO,GLO_CLIENTE"
        End If

        If Not Nada(Pi) And Not Nada(Pf) Then
            Msg1.Text = Pi & " ---> " & Pf
            Mensaje_Ayuda = ""
            iMensaje_Ayuda = 0
            Tabla_Nom = Genera_Cnn("CONFIG.MDB")

            ' Only six tables are merged; CUA and GRA are not touched here.
            For I = 1 To 6
                If I = 1 Then Tabla = "LBL"
                If I = 2 Then Tabla = "LIS"
                If I = 3 Then Tabla = "TXT"
                If I = 4 Then Tabla = "BOT"
                If I = 5 Then Tabla = "DIV"
                If I = 6 Then Tabla = "CSS"

                ' BORRAMOS FINAL (TODO LOS NO BÁSICOS)
                Sql("DELETE FROM " & Tabla & " WHERE FRM" & Tabla & " = """ & Pf & """ AND ISNULL(APP" & Tabla & ",'') <> 'B'", Genera_Cnn("CONFIG.MDB"))

                ' COPIAMOS INICIAL A FINAL (SOLO TRAEMOS LO NO EXISTENTE)
                Ds_A = Sel("SELECT * FROM " & Tabla & " WHERE FRM" & Tabla & " = """ & Pi & """", , Tabla_Nom)
                For Each Row_A In Ds_A.Tables(0).Rows

                    Call QuitarNulos(Row_A)

                    With Row_A
                        For K = 0 To .Table.Columns.Count - 1
                            If .Item(K).GetType().ToString = "System.String" Then
                                ' CAMBIAMOS PANTALLA
                                .Item(K) = Cadena(Replace(Cadena(Row_A.Item(K)), Pi, Pf))

                                ' Get_Campos_Coma splits the pair; items 1 and 2 are used as
                                ' search and replacement.
                                For J = 1 To UBound(Partes)
                                    Es_Cadena = Get_Campos_Coma(Partes(J))(1) : Cam2 = Get_Campos_Coma(Partes(J))(2)
                                    .Item(K) = Replace(Cadena(Row_A.Item(K)), Es_Cadena, Cam2)
                                Next
                            End If
                        Next
                    End With

                    ' COMPROBAMOS QUE NO EXISTE ESE ELEMENTO En LA PANTALLA
                    Actua = True

                    ' CSS rows are matched on both NOM and RES; other tables on NOM only.
                    If Tabla = "CSS" Then
                        Strsql = "SELECT * FROM " & Tabla & " WHERE FRM" & Tabla & " = """ & Pf & """ AND NOM" & Tabla & " = '" & Row_A.Item("NOM" & Tabla) & "' AND RES" & Tabla & " = '" & Row_A.Item("RES" & Tabla) & "'"
                        Ds = Sel(Strsql, , Tabla_Nom)
                    Else
                        Strsql = "SELECT * FROM " & Tabla & " WHERE FRM" & Tabla & " = """ & Pf & """ AND NOM" & Tabla & " = '" & Row_A.Item("NOM" & Tabla) & "'"
                        Ds = Sel(Strsql, , Tabla_Nom)
                    End If


                    ' An existing target row, which after the delete can only be a 'B' row, means
                    ' the source row is skipped.
                    If Ds.Tables(0).Rows.Count > 0 Then Actua = False

                    If Actua Then
                        QuitarNulos(Row_A, , False)
                        Graba(Tabla, Row_A, , Tabla_Nom)
                    End If


                Next
            Next

        End If

    End Sub
#End Region

#Region "Enable_Cuadro"
    ''' <summary>
    ''' Cua holds the index of a frame in MCua; the frame is enabled only when the textbox is
    ''' editable, and a non-numeric Cua is ignored.
    ''' </summary>
    Private Sub Enable_Cuadro(Txt As MiTextbox)
        Dim Valor As String
        Valor = Txt.Cua
        If IsNumeric(Valor) Then MCua(CInt(Valor)).Enabled = Not (Txt.ReadOnly)
    End Sub
#End Region

#Region "Procesa_Bucle"

    ''' <summary>
    ''' Seleccion is "LISTA", a SELECT statement, or any other text; every case except SELECT reuses
    ''' Ds_Comun.
    ''' </summary>
    Private Sub Procesa_Bucle(Seleccion As String, WAcciones As String)

        Dim Ds As DataSet, Row As DataRow, I As Short, Partes() As String

        Rarena()
        If Seleccion = "LISTA" Then
            Ds = Ds_Comun
        Else
            'PASAMOS VD1('M','Z','C',TIP) A cajon(V).TIP
            If InStr(UCase(Seleccion), "SELECT") > 0 Then
                Seleccion = Quita_Parentesis(Traduce_Funciones(Seleccion))
                Ds = Sel(Seleccion)
                ' A dataset with no tables means the query failed; the message is suppressed
                ' during tasks, and Rnormal runs before leaving.
                If Ds.Tables.Count = 0 Then
                    If Not Ejecutando_Tarea Then MsgBox("ERROR EN DATOS BUCLE")
                    Rnormal()
                    Exit Sub
                End If
                ' The table is renamed with the name Fic_Sel returns for the query.
                Ds.Tables(0).TableName = Fic_Sel(Seleccion)

            Else
                Ds = Ds_Comun
            End If
        End If

        ' This check also covers an empty Ds_Comun.
        If Ds.Tables.Count = 0 Then
            If Not Ejecutando_Tarea And Not Glo_Automatico Then
                MsgBox("Selección de datos incorrecta para bucle")
            End If
        Else
            ' Fila_Comun is the row the called functions read, so it is set before each row's
            ' actions and cleared afterwards.
            Fila_Comun = Nothing
            Procesando_Bucle = True
            Rarena()
            For Each Row In Ds.Tables(0).Rows
                ' Per-row flags are reset so a warning or skip request from one row does not carry
                ' into the next.
                Ultimo_Aviso = ""
                Glo_Salta_Fila_Bucle = False
                If Empresa("RIEGOS01") Then
                    If Pantalla = "M-CLI" And InStr(WAcciones, "FUN-ENVIAR-EMA") > 0 Then
                        Comm_Par5 = "DESDE M-CLI"
                    End If
                End If

                Fila_Comun = Row

                ' The action list is split again for each row, so the field translations below
                ' start from the raw text every time; parts are used from index 1.
                Partes = Get_Partes(WAcciones)
                For I = 1 To UBound(Partes)
                    Rarena()
                    ' Parts containing "!P-EMA" are translated twice against the current row, the
                    ' second time with True.
                    If InStr(Partes(I), "!P-EMA") > 0 Then
                        Partes(I) = Traduce_Campos(Partes(I))
                        Partes(I) = Traduce_Campos(Partes(I), True)
                    End If

                    Procesa_Funcion(Partes(I))
                    ' A function can set Glo_Salta_Fila_Bucle to drop the rest of this row's
                    ' actions; the loop then moves to the next row.
                    If Glo_Salta_Fila_Bucle Then
                        Exit For
                    End If
                Next
            Next

            ' Flags and shared row are cleared only after all rows have been processed.
            Procesando_Bucle = False
            Rnormal()
            Fila_Comun = Nothing
            Ds = Nothing
            Rnormal()
        End If
    End Sub

#End Region

End Class
