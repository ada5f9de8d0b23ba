''' <summary>
''' Runs SQL typed into SqlTxt and shows the result in GridDatos, choosing a path by the keywords in
''' the text. A SELECT is bound read-only. A DELETE or UPDATE with WHERE is first rewritten as a
''' SELECT that previews the affected rows, and the real statement runs only when DELUPD is clicked.
''' INSERT, CREATE and a few admin commands run after a confirmation. The handlers share state
''' through fields: Wds is the bound result, Fichero is the table guessed for Modificar and Grabar,
''' Del_Upd is the statement waiting for DELUPD, Pend_Grabar marks unsaved grid edits, and
''' Base_Datos, once picked, sends every query to that file. Edits require Modificar before Grabar
''' writes them.
''' </summary>
Public Class iSql
    ''' <summary>
    ''' Table name taken from the FROM clause, kept only when Clv.Tables contains it; an empty value
    ''' makes Modificar refuse and Grabar skip writing.
    ''' </summary>
    Dim Fichero As String
    Dim Wds As New DataSet
    ''' <summary>
    ''' Set by Modificar, cleared by Grabar or by a new query; Ejecutar_Click and closing both check
    ''' it so grid edits are not silently lost.
    ''' </summary>
    Dim Pend_Grabar As Boolean
    ''' <summary>
    ''' Del_Upd's keyword decides which branch DELUPD_Click runs. An empty Base_Datos means Sel and
    ''' Sql get an empty connection argument; otherwise Sel_Mdb or Genera_Cnn receive the picked
    ''' file. Ultima_Instrucc is what Button1 puts back in the editor.
    ''' </summary>
    Dim Del_Upd, Base_Datos, Ultima_Instrucc As String

    Private Sub Ejecutar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ejecutar.Click
        Dim i, j As Integer
        Dim K_Sql As String
        Dim Control As Boolean
        Dim Res As DataSet
        ' A new result replaces Wds, so answering anything but Yes aborts and keeps the edits.
        If Pend_Grabar Then
            If MsgBoxResult.Yes <> MsgBox("AVISO, Existen cambios pendientes de guardar ¿Desea PERDER los cambios realizados?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
                Exit Sub
            End If
            Pend_Grabar = False
        End If
        If Nada(SqlTxt.Text, False) Then
            Exit Sub
        End If
        Del_Upd = ""
        ' Keyword tests are case-sensitive on the raw text. Because And binds tighter than Or,
        ' text starting with SELECT always takes this branch. Any other text qualifies only if it
        ' contains SELECT and none of "INSERT INTO", "DELETE " and "UPDATE ".
        If InStr(SqlTxt.Text, "SELECT") > 0 And InStr(SqlTxt.Text, "INSERT INTO") = 0 And InStr(SqlTxt.Text, "DELETE ") = 0 And InStr(SqlTxt.Text, "UPDATE ") = 0 Or Mid(Trim(SqlTxt.Text), 1, 6) = "SELECT" Then
            Control = True
            ' Uppercasing keeps the later uppercase FROM search working. OPENQUERY text is left as
            ' typed so its inner pass-through query is not altered.
            If InStr(UCase(SqlTxt.Text), "OPENQUERY") = 0 Then
                SqlTxt.Text = UCase(SqlTxt.Text)
            End If
            Cursor.Current = Cursors.WaitCursor
            If Not Nada(Base_Datos, False) Then
                Res = Sel_Mdb(SqlTxt.Text, Base_Datos, "")
            Else
                Res = Sel(SqlTxt.Text, "", "", False, False, "", "", False)
            End If
            ' With no table returned, the previous result stays bound and Fichero is not
            ' recomputed.
            If Res.Tables.Count = 0 Then
                MsgBox("Selección de datos incorrecta")
                Exit Sub
            End If
            Wds = Res
            GridDatos.SetDataBinding(Wds, "Table")
            Registro()
            ' Tries 3, 4 and 5 characters after "FROM " against Clv.Tables, and the first match
            ' wins. For "SELECT * FROM ARTIC WHERE", the tries are "ART", "ARTI", then "ARTIC".
            ' Names longer than five characters, or set off by more than one space, leave Fichero
            ' empty.
            i = InStr(SqlTxt.Text, "FROM")
            If i > 0 Then
                Fichero = Mid(SqlTxt.Text, i + 5, 3)
                If Clv.Tables.IndexOf(Fichero) = -1 Then
                    Fichero = Mid(SqlTxt.Text, i + 5, 4)
                    If Clv.Tables.IndexOf(Fichero) = -1 Then
                        Fichero = Mid(SqlTxt.Text, i + 5, 5)
                        If Clv.Tables.IndexOf(Fichero) = -1 Then
                            Fichero = ""
                        End If
                    End If
                End If
            Else
                Fichero = ""
            End If
            ' The grid stays read-only and Grabar hidden until Modificar unlocks editing.
            Grabar.Visible = False
            Modificar.Visible = True
            Exportar.Visible = True
            GridDatos.ReadOnly = True
            Pend_Grabar = False
            Cursor.Current = Cursors.Arrow
            Registros.Text = "Registros: " & Wds.Tables(0).Rows.Count
        Else
            ' This only warns. Nothing runs, because both branches below also require WHERE.
            If (InStr(SqlTxt.Text, "DELETE") > 0 Or InStr(SqlTxt.Text, "UPDATE") > 0) And InStr(SqlTxt.Text, "WHERE") = 0 Then
                MsgBox("Debe especificar una cláusula WHERE para esta instrucción")
            End If
            ' Text containing TRIGGER is excluded here so that CREATE TRIGGER text reaches the
            ' CREATE branch instead.
            If (InStr(SqlTxt.Text, "DELETE") > 0 And InStr(SqlTxt.Text, "WHERE") > 0) And InStr(SqlTxt.Text, "TRIGGER") = 0 Then
                Control = True
                Del_Upd = SqlTxt.Text
                K_Sql = Del_Upd
                ' Only the first DELETE, the statement keyword, is replaced. The "DELETE *" form
                ' is replaced with its asterisk, so it does not become "SELECT * * FROM".
                i = InStr(K_Sql, "DELETE")
                If Mid(K_Sql, i, 8) = "DELETE *" Then
                    K_Sql = Mid(K_Sql, 1, i - 1) & "SELECT *" & Mid(K_Sql, i + 8)
                Else
                    K_Sql = Mid(K_Sql, 1, i - 1) & "SELECT *" & Mid(K_Sql, i + 6)
                End If
                ' Replace swaps every "SELECT * D" in the text, not just the leading one.
                If Mid(K_Sql, 1, 10) = "SELECT * D" Then
                    K_Sql = Replace(K_Sql, "SELECT * D", "SELECT * ")
                End If
                Cursor.Current = Cursors.WaitCursor
                If Not Nada(Base_Datos, False) Then
                    Res = Sel_Mdb(K_Sql, Base_Datos, "")
                Else
                    Res = Sel(K_Sql, "", "", False, False, "", "", False)
                End If
                If Res.Tables.Count <> 0 Then
                    Wds = Res
                    GridDatos.SetDataBinding(Wds, "Table")
                    GridDatos.ReadOnly = True
                    Pend_Grabar = False
                    Cursor.Current = Cursors.Arrow
                    Registros.Text = "Registros: " & Wds.Tables(0).Rows.Count
                    ' Confirm mode: SqlTxt is disabled and the other buttons are hidden, so
                    ' Del_Upd cannot change before DELUPD executes it. If the preview fails,
                    ' Del_Upd stays set but DELUPD stays hidden.
                    DELUPD.Text = "ELIMINAR FILAS"
                    DELUPD.Visible = True
                    Ejecutar.Visible = False
                    Grabar.Visible = False
                    Modificar.Visible = False
                    SqlTxt.Enabled = False
                    Registro()
                End If
            End If
            If InStr(SqlTxt.Text, "UPDATE") > 0 And InStr(SqlTxt.Text, "WHERE") > 0 And InStr(SqlTxt.Text, "TRIGGER") = 0 Then
                Control = True
                Del_Upd = SqlTxt.Text
                i = InStr(Del_Upd, " SET ")
                j = InStr(Del_Upd, " FROM ")
                ' For the UPDATE ... FROM form, the preview is SELECT * plus everything from "
                ' FROM " onward, so the SET part is dropped.
                If j > 0 Then
                    K_Sql = "SELECT * " & Mid(Del_Upd, j, Len(Del_Upd))
                Else
                    j = InStr(Del_Upd, " WHERE ")
                    If j = 0 Then j = InStr(Del_Upd, "WHERE")
                    ' Keeps the text up to " SET " plus the WHERE clause onward. For "UPDATE ART
                    ' SET DESART='X' WHERE CODART='1'", i is 11, giving "UPDATE ART   WHERE
                    ' CODART='1'", then "SELECT * FROM ART   WHERE CODART='1'". It requires " SET
                    ' " with a space on each side; WHERE is found with or without them.
                    K_Sql = Mid(Del_Upd, 1, i) & " " & Mid(Del_Upd, j, Len(Del_Upd))
                    ' Replace turns every occurrence of UPDATE in the text into "SELECT * FROM".
                    K_Sql = Replace(K_Sql, "UPDATE", "SELECT * FROM")
                End If
                Cursor.Current = Cursors.WaitCursor
                If Not Nada(Base_Datos, False) Then
                    Res = Sel_Mdb(K_Sql, Base_Datos, "")
                Else
                    Res = Sel(K_Sql, "", "", False, False, "", "", False)
                End If
                If Res.Tables.Count <> 0 Then
                    Wds = Res
                    GridDatos.SetDataBinding(Wds, "Table")
                    GridDatos.ReadOnly = True
                    Pend_Grabar = False
                    Cursor.Current = Cursors.Arrow
                    Registros.Text = "Registros: " & Wds.Tables(0).Rows.Count
                    DELUPD.Text = "REALIZAR CAMBIOS"
                    DELUPD.Visible = True
                    Ejecutar.Visible = False
                    Grabar.Visible = False
                    Modificar.Visible = False
                    SqlTxt.Enabled = False
                    Registro()
                End If
            End If
            ' INSERT has no preview; it runs right after a Yes. The dialog defaults to No and
            ' shows the full statement.
            If InStr(SqlTxt.Text, "INSERT") > 0 And InStr(SqlTxt.Text, "TRIGGER") = 0 Then
                Control = True
                Del_Upd = SqlTxt.Text
                If MsgBoxResult.Yes = MsgBox("¿Desea insertar las filas?" & vbCr & Del_Upd, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
                    Cursor.Current = Cursors.WaitCursor
                    If Not Nada(Base_Datos, False) Then
                        Sql(Del_Upd, Genera_Cnn(Base_Datos, ""), False, True)
                    Else
                        Sql(Del_Upd, "", False, True)
                    End If
                    Controla_Braletro(Del_Upd, "SQL")
                    Cursor.Current = Cursors.Arrow
                    MsgBox("Fila/s insertadas")
                End If
            End If
            ' CREATE is accepted whatever ran before. DBCC, ALTER and EXEC are accepted only when
            ' no earlier branch set Control. A CREATE TRIGGER whose body holds UPDATE ... WHERE
            ' skips the earlier branches because of TRIGGER and lands here.
            If (Control = False And (InStr(SqlTxt.Text, "DBCC ") > 0 Or InStr(SqlTxt.Text, "ALTER ") > 0 Or InStr(SqlTxt.Text, "EXEC ") > 0)) Or InStr(SqlTxt.Text, "CREATE ") > 0 Then
                Control = True
                Del_Upd = SqlTxt.Text
                If MsgBoxResult.Yes = MsgBox("¿Desea hacer las alteraciones en la base de datos?" & vbCr & Del_Upd, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
                    Cursor.Current = Cursors.WaitCursor
                    If Not Nada(Base_Datos, False) Then
                        Sql(Del_Upd, Genera_Cnn(Base_Datos, ""), False, True)
                    Else
                        Sql(Del_Upd, "", False, True)
                    End If
                    Controla_Braletro(Del_Upd, "SQL")
                    Cursor.Current = Cursors.Arrow
                    MsgBox("Alteraciones realizadas")
                End If
            End If
        End If
        ' Stored even when nothing executed, so Button1 can restore it.
        Ultima_Instrucc = SqlTxt.Text
    End Sub

    Private Sub Salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Salir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' S1 to S4 each copy a stored statement from L1 to L4 into the editor and return to the first
    ''' tab.
    ''' </summary>
    Private Sub S1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles S1.Click
        SqlTxt.Text = L1.Text
        TabControl1.SelectedTab = TabControl1.TabPages(0)
        SqlTxt.Focus()
    End Sub

    Private Sub S2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles S2.Click
        SqlTxt.Text = L2.Text
        TabControl1.SelectedTab = TabControl1.TabPages(0)
        SqlTxt.Focus()
    End Sub

    Private Sub S3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles S3.Click
        SqlTxt.Text = L3.Text
        TabControl1.SelectedTab = TabControl1.TabPages(0)
        SqlTxt.Focus()
    End Sub

    Private Sub S4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles S4.Click
        SqlTxt.Text = L4.Text
        TabControl1.SelectedTab = TabControl1.TabPages(0)
        SqlTxt.Focus()
    End Sub

    ''' <summary>
    ''' Sends only Modified or Added rows to Graba for Fichero; rows deleted in the grid are never
    ''' sent, matching the warning in Modificar. The final notice appears after any Yes, even when
    ''' Fichero is empty and nothing was written.
    ''' </summary>
    Private Sub Grabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Grabar.Click
        Dim row As DataRow
        If MsgBoxResult.Yes = MsgBox("¿Desea grabar los cambios?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
            If Not Nada(Fichero, False) And Wds.Tables.Count > 0 Then
                If Wds.Tables(0).Rows.Count > 0 Then
                    If Not Nada(Base_Datos, False) Then
                        MsgBox("ADVERTENCIA: Sólo las bases de datos y tablas que cumplen los requisitos de diseño de Braletro Informática pueden ser modificados")
                    End If
                    Cursor.Current = Cursors.WaitCursor
                    For Each row In Wds.Tables(0).Rows
                        If row.RowState = DataRowState.Modified Or row.RowState = DataRowState.Added Then
                            Graba(Fichero, row, "", "", False, "", "", "", "", "")
                        End If
                    Next
                    GridDatos.ReadOnly = True
                    Pend_Grabar = False
                    Cursor.Current = Cursors.Arrow
                    MsgBox("Cambios realizados.Pulse otra vez en modificar si desea hacer más cambios.")
                End If
            End If
            MsgBox("AVISO: Deberá realizar ahora una comproabación de base de datos")
        End If
    End Sub

    ''' <summary>
    ''' Development flags skip the checks. Otherwise the user must be an administrator and type the
    ''' expected key; a wrong key or a cancel exits silently.
    ''' </summary>
    Private Sub Modificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Modificar.Click
        If Fichero = "" Then
            MsgBox("No se pudo identificar el fichero a modificar")
            Exit Sub
        End If
        If Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
            If Not Glo_EsAdmin Then
                MsgBox("Esta opción debe usarla el administrador del sistema")
                Exit Sub
            Else
                If InputBox("CLAVE PARA MODIFICAR", "CLAVE", "", -1, -1) <> "<CLAVE_MODIFICAR>" Then
                    Exit Sub
                End If
            End If
        End If
        MsgBox("AVISO: Sólo se puede modifcar datos. Las filas (registros) que se eliminen NO se eliminarán de la base de datos.")
        MsgBox("AVISO: Los cambios que realice quedan bajo su responsabilidad. Los cambios pueden alterar el correcto funcionamiento de la aplicación.")
        GridDatos.ReadOnly = False
        Pend_Grabar = True
        Grabar.Visible = True
    End Sub

    ''' <summary>
    ''' Fills an empty editor on activation. A SELECT handed over through Comm_Par1 and Comm_Par2 is
    ''' used once, and both are cleared so a later activation does not reload it. Otherwise a
    ''' template is inserted. The trailing space lets typing continue after FROM. With text already
    ''' present, focus goes to the grid.
    ''' </summary>
    Private Sub iSql_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Nada(SqlTxt.Text, False) Then
            If Comm_Par2 = "SELECT" And Comm_Par1 <> "" Then
                SqlTxt.Text = Comm_Par1
                SqlTxt.Focus()
                Comm_Par1 = ""
                Comm_Par2 = ""
            Else
                SqlTxt.Text = "SELECT * FROM"
                SqlTxt.Focus()
            End If
            SqlTxt.AppendText(" ")
        Else
            GridDatos.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Yes cancels the close so the user can press Grabar; No closes and discards the edits.
    ''' </summary>
    Private Sub iSql_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Pend_Grabar Then
            If MsgBoxResult.Yes = MsgBox("Ha realizado cambios que están pendientes de grabar. ¿Desea grabar los cambios?", MsgBoxStyle.YesNo) Then
                MsgBox("Pinche el botón de grabar")
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the statement that was previewed, only after a second confirmation. On Yes, Del_Upd is
    ''' cleared and the editor is emptied and re-enabled. On No, the form stays in confirm mode
    ''' until Button1 leaves it.
    ''' </summary>
    Private Sub DELUPD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DELUPD.Click
        If InStr(Del_Upd, "DELETE") > 0 Then
            If MsgBoxResult.Yes = MsgBox("¿Desea eliminar todas las filas visualizadas?" & vbCr & Del_Upd, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
                Cursor.Current = Cursors.WaitCursor
                If Not Nada(Base_Datos, False) Then
                    Sql(Del_Upd, Genera_Cnn(Base_Datos, ""), False, True)
                Else
                    Sql(Del_Upd, "", False, True)
                End If
                Controla_Braletro(Del_Upd, "SQL")
                Cursor.Current = Cursors.Arrow
                MsgBox("Datos eliminados")
                Del_Upd = ""
                DELUPD.Visible = False
                Ejecutar.Visible = True
                Grabar.Visible = True
                Modificar.Visible = True
                SqlTxt.Enabled = True
                SqlTxt.Text = ""
                GridDatos.ResetText()
            End If
        End If
        If InStr(Del_Upd, "UPDATE") > 0 Then
            If MsgBoxResult.Yes = MsgBox("¿Desea realizar los cambios sobre todas las filas visualizadas?" & vbCr & Del_Upd, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
                Cursor.Current = Cursors.WaitCursor
                If Not Nada(Base_Datos, False) Then
                    Sql(Del_Upd, Genera_Cnn(Base_Datos, ""), False, True)
                Else
                    Sql(Del_Upd, "", False, True)
                End If
                Controla_Braletro(Del_Upd, "SQL")
                Cursor.Current = Cursors.Arrow
                MsgBox("Cambios realizados")
                Del_Upd = ""
                DELUPD.Visible = False
                Ejecutar.Visible = True
                SqlTxt.Enabled = True
                SqlTxt.Text = ""
                GridDatos.ResetText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The chosen .MDB stays in Base_Datos for the life of the form and redirects every later query
    ''' and command.
    ''' </summary>
    Private Sub Seleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Seleccionar.Click
        Base_Datos = Buscar_Fic("Bases de datos", "*.MDB", "C:\", "")
    End Sub

    ''' <summary>
    ''' Both choices write Wds to RESULT.TXT under WsofysPath, with "N" or "S" as the third
    ''' argument. The Excel path also copies the file to RESULT.XLS and opens that copy.
    ''' </summary>
    Private Sub Exportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Exportar.Click
        If MsgBoxResult.Yes = MsgBox("¿Desea Exportar los datos a " & WsofysPath & "\RESULT.TXT ?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
            If MsgBoxResult.Yes = MsgBox("¿Desea visualizar los datos con Ms Excel?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
                Exportar_Tabulaciones(WsofysPath & "\RESULT.TXT", Wds, "N", "", "")
                FileCopy(WsofysPath & "\RESULT.TXT", WsofysPath & "\RESULT.XLS")
                Abre_Fichero(WsofysPath & "\RESULT.XLS", "EXCEL")
            Else
                Exportar_Tabulaciones(WsofysPath & "\RESULT.TXT", Wds, "S", "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves preview or result mode and restores the last executed text. Del_Upd keeps its value,
    ''' but DELUPD is hidden, so that value cannot run.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DELUPD.Visible = False
        Ejecutar.Visible = True
        Grabar.Visible = False
        Modificar.Visible = False
        Exportar.Visible = False
        SqlTxt.Enabled = True
        SqlTxt.Text = Ultima_Instrucc
        SqlTxt.Focus()
    End Sub

    ''' <summary>
    ''' Buttons that need a result start hidden. The title is prefixed with Glo_Catalogo in
    ''' parentheses.
    ''' </summary>
    Private Sub iSql_Load(sender As Object, e As EventArgs) Handles Me.Load
        Grabar.Visible = False
        Modificar.Visible = False
        Exportar.Visible = False
        Text = "(" & Glo_Catalogo & ") " & Text
    End Sub

    Private Sub GridDatos_CurrentCellChanged(sender As Object, e As EventArgs) Handles GridDatos.CurrentCellChanged
        Registro()
    End Sub

    ''' <summary>
    ''' Shows a 1-based position: with CurrentRowIndex 0 and 25 rows, the caption reads " REGISTRO
    ''' NÚM. 1 de 25". It reads Wds.Tables(0), which exists after any successful query.
    ''' </summary>
    Private Sub Registro()
        GridDatos.CaptionText = " REGISTRO NÚM. " & CStr(GridDatos.CurrentRowIndex + 1) & " de " & Wds.Tables(0).Rows.Count
    End Sub
End Class
