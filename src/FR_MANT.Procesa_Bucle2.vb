' Runs a list of actions once for each data row while exposing that row through shared form
' fields, and formats text box contents by field type. Procesa_Bucle2 picks a dataset (Ds_Comun or
' a query result) and, for each row, sets Fila_Comu2, splits the actions with Get_Partes and
' passes each part to Procesa_Funcion. XML_Ds_Comun_Tabla_Bucledatos does the same over a named
' table of Ds_Comun using Fila_Comun. Procesando_Bucle is true while either loop runs, and an
' action that sets Glo_Salta_Fila_Bucle skips the rest of that row's actions.
Imports System.Net.Mail
Imports System.Net.Mime
Partial Public Class FR_MANT
    Inherits Form

    Private Sub Procesa_Bucle2(ByVal Seleccion As String, ByVal WAcciones As String)
        Dim Ds As DataSet
        Dim X As Short
        Dim Partes() As String

        Rarena()

        ' "LISTA", or any selection without "SELECT" in any letter case, uses Ds_Comun; only a
        ' query is translated and run.
        If Seleccion = "LISTA" Then
            Ds = Ds_Comun
        Else
            If InStr(UCase(Seleccion), "SELECT") > 0 Then
                Seleccion = Quita_Parentesis(Traduce_Funciones(Seleccion))
                Ds = Sel(Seleccion, "", "", False, False, "", "", False)
                If Ds.Tables.Count = 0 Then
                    If Not Ejecutando_Tarea Then
                        MsgBox("ERROR EN DATOS BUCLE")
                    End If
                    Rnormal()
                    Exit Sub
                Else
                    Ds.Tables(0).TableName = Fic_Sel(Seleccion)
                End If
            Else
                Ds = Ds_Comun
            End If
        End If
        ' Ds_Comun can also arrive here with no tables.
        If Ds.Tables.Count = 0 Then
            If Not Ejecutando_Tarea And Not Glo_Automatico Then
                MsgBox("Selección de datos incorrecta para bucle")
            End If
            Exit Sub
        End If

        Fila_Comu2 = Nothing

        Procesando_Bucle = True
        Rarena()
        For Each Fila_Bucle As DataRow In Ds.Tables(0).Rows
            Glo_Salta_Fila_Bucle = False
            If Empresa("RIEGOS01") Then
                If Pantalla = "M-CLI" And InStr(WAcciones, "FUN-ENVIAR-EMA") > 0 Then
                    comm_par5 = "DESDE M-CLI"
                End If
            End If
            Fila_Comu2 = Fila_Bucle
            ' Partes is rebuilt for every row, so text translated for one row never carries into
            ' the next.
            Partes = Get_Partes(WAcciones)
            ' The loop starts at 1, so element 0 of Partes is never run.
            For X = 1 To UBound(Partes)
                Rarena()
                ' Parts containing "!P-EMA" are translated twice, the second time with True, after
                ' the current row is set.
                If InStr(Partes(X), "!P-EMA") > 0 Then
                    Partes(X) = Traduce_Campos(Partes(X))
                    Partes(X) = Traduce_Campos(Partes(X), True)
                End If
                Procesa_Funcion(Partes(X))
                If Glo_Salta_Fila_Bucle Then
                    Exit For
                End If
            Next
        Next
        Procesando_Bucle = False
        Rnormal()
        Fila_Comu2 = Nothing
        Ds = Nothing
        Rnormal()

    End Sub

    Public Sub XML_Ds_Comun_Tabla_Bucledatos(ByVal Tabla As String, ByVal WAcciones As String)
        Dim X As Integer
        Dim Partes() As String
        Fila_Comun = Nothing

        Procesando_Bucle = True
        Rarena()
        ' The loop variable is the shared field itself, so called actions see the current row.
        For Each Fila_Comun In Ds_Comun.Tables(Tabla).Rows
            Ultimo_Aviso = ""
            Glo_Salta_Fila_Bucle = False
            Partes = Get_Partes(WAcciones)
            For X = 1 To UBound(Partes)
                Rarena()
                If InStr(Partes(X), "!P-EMA") > 0 Then
                    Partes(X) = Traduce_Campos(Partes(X))
                    Partes(X) = Traduce_Campos(Partes(X), True)
                End If
                Procesa_Funcion(Partes(X))
                If Glo_Salta_Fila_Bucle Then
                    Exit For
                End If
            Next
        Next
        Procesando_Bucle = False
        Rnormal()
        Fila_Comun = Nothing
        Rnormal()
    End Sub

    Private Sub Asigna_y_Edita(ByVal Wtxt As MiTextbox, ByVal Valor As Object)
        ' DBNull becomes an empty string because CStr cannot convert DBNull.
        If Valor Is System.DBNull.Value Then Valor = ""
        Wtxt.Text = CStr(Valor)
        Edita_Texto(Wtxt)
    End Sub

    Private Sub Edita_Texto(ByVal Wtxt As MiTextbox)
        ' Types "A" and "M", and "N" with format "0", keep their text as entered.
        If Not (Wtxt.Tip = "A" Or Wtxt.Tip = "M" Or (Wtxt.Tip = "N" And Wtxt.Formato = "0")) Then
            If Not Buscando And Not Habilitando_Aceptar And Not Deshabilita_Edicion Then
                Dim Des As Boolean
                ' The flag is saved and restored so callers keep their own setting.
                Des = Desactiva_TextChange
                Desactiva_TextChange = True
                Select Case Wtxt.Tip
                    Case "N"
                        ' Numeric text holding a wildcard is left unformatted.
                        If Not wilcard(Wtxt.Text) Then Wtxt.Text = mk_edit(Wtxt.Formato, Wtxt.Text)
                    Case "F"
                        ' Dates are assigned with change handling on.
                        Desactiva_TextChange = False
                        Wtxt.Text = mk_fec(Wtxt.Text)
                End Select
                Desactiva_TextChange = Des
            End If
        End If

    End Sub

End Class
