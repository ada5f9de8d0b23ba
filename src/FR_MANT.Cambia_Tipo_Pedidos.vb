Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Converts pending customer orders of type '0' (ESTCPC = 'P') into type '1'. Each selected
    ''' header is copied to a new CPC row with a fresh number, its DPC lines are moved to it, and
    ''' totals are recalculated for both documents. The source header is then closed. The date and
    ''' document filters are optional and narrow the selection.
    ''' </summary>
    Private Sub Cambia_Tipo_Pedido_Cliente_01(ByVal Fecha As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String)
        Dim Wh As String = ""
        Dim W_Registro As Integer = 0
        Dim Dr_Newd As DataRow
        Dim Dr_Mtop As DataRow
        Dim Datos_Doc As Boolean
        Dim I As Integer

        If Not Comun_Publico.Nada(Fecha) Then
            Wh = Wh & Comun_Publico.Construct(Fecha, "FECCPC", "F")
        End If
        ' Once any of the three values is given, all three Construct calls are appended, so
        ' Construct also receives the empty ones.
        If Not Comun_Publico.Nada(Doc) Or Not Comun_Publico.Nada(Tip) Or Not Comun_Publico.Nada(Num) Then
            Wh = Wh & Comun_Publico.Construct(Doc, "DOCCPC", "A") & Comun_Publico.Construct(Tip, "TIPCPC", "A") & Comun_Publico.Construct(Num, "NUMCPC", "N")
        End If

        Dim Sql As String = "SELECT * FROM CPC WHERE ESTCPC = 'P' AND TIPCPC = '0' " & Wh
        Dim Ds_Mtop As DataSet = Datos.Sel(Sql)


        For Each Dr_Mtop In Ds_Mtop.Tables(0).Rows
            W_Registro = W_Registro + 1

            Dr_Newd = Datos.New_row("CPC")

            ' Copies by column position, so it requires that SELECT * on CPC returns the columns
            ' in the same order as the blank row from New_row("CPC").
            For I = 0 To Dr_Newd.Table.Columns.Count - 1
                Dr_Newd(I) = Dr_Mtop(I)
            Next I

            Dr_Newd("TIPCPC") = "1"
            ' Datos_Doc is never assigned, so the counter gets its default False; the new number
            ' comes from counter 11, while the supplier variants use counters 7 and 17.
            Dr_Newd("NUMCPC") = Comun_Publico.Contador_Acu(Datos_Doc, "", "G", 11)

            Datos.Get_Cli(Datos_Doc, Dr_Mtop("CLICPC"))
            ' The type '1' copy always gets both tax flags set to 'N', whatever the customer
            ' record holds.
            Dr_Newd("IVACPC") = "N"
            Dr_Newd("REQCPC") = "N"

            Datos.Graba("CPC", Dr_Newd, "A")

            ' Repoints the lines to the new header and prepends the old number to the line text.
            ' For example, moving order 120 to 345 turns a TEXDPC of 'abc' into '120abc', and a
            ' null TEXDPC into '120'. This runs after Graba so the new header exists first.
            Sql = "UPDATE DPC SET TIPDPC = '1', CDCDPC = " & Dr_Newd("NUMCPC") & ", TEXDPC = '" & Dr_Mtop("NUMCPC") & "' " +
                  "+ ISNULL(TEXDPC,'') WHERE DOCDPC = '" & Dr_Mtop("DOCCPC") & "' AND TIPDPC = '" & Dr_Mtop("TIPCPC") & "' AND " +
                  "CDCDPC = " & Dr_Mtop("NUMCPC")

            Datos.Sql(Sql, , , True)

            ' Quita totalmente los importes del documento origen

            Version7.Actualiza_Totales_Doc("E", Dr_Mtop("DOCCPC"), Dr_Mtop("TIPCPC"), Dr_Mtop("NUMCPC"), -1, No_Hagas_Activated, True)

            '   Descarga totalmente los artículos del documento destino

            Version7.Actualiza_Totales_Doc("E", Dr_Newd("DOCCPC"), Dr_Newd("TIPCPC"), Dr_Newd("NUMCPC"), -1, No_Hagas_Activated, True)

            ' Setting ESTCPC to 'X' takes the source out of the ESTCPC = 'P' selection, so a rerun
            ' does not convert it again; NRECPC records the number it moved to.
            Sql = "UPDATE CPC SET TXTCPC = 'PASADO', NRECPC = '" & Dr_Newd("NUMCPC") & "', ESTCPC = 'X' " +
                  "WHERE DOCCPC = '" & Dr_Mtop("DOCCPC") & "' AND TIPCPC = '" & Dr_Mtop("TIPCPC") & "' AND " +
                  "NUMCPC = " & Dr_Mtop("NUMCPC")

            Datos.Sql(Sql, , , True)

        Next Dr_Mtop

        ' W_Registro counts every selected row. The message is skipped while Ejecutando_Tarea is
        ' set.
        If Not Comun_Publico.Ejecutando_Tarea Then
            MsgBox("Se ha convertido " & W_Registro & " Pedidos")
        End If


    End Sub
    ''' <summary>
    ''' Runs the same conversion for supplier orders in the opposite direction, type '1' to '0'. It
    ''' uses counter 7, and the tax flags come from the supplier record.
    ''' </summary>
    Private Sub Cambia_Tipo_Pedido_Proveedor_10(ByVal Fecha As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String)
        Dim Wh As String = ""
        Dim W_Registro As Integer = 0
        Dim Dr_Newd As DataRow
        Dim Dr_Mtop As DataRow
        Dim Datos_Doc As Boolean
        Dim Ds_Pro As DataSet
        Dim I As Integer

        If Not Comun_Publico.Nada(Fecha) Then
            Wh = Wh & Comun_Publico.Construct(Fecha, "FECCPP", "F")
        End If
        If Not Comun_Publico.Nada(Doc) Or Not Comun_Publico.Nada(Tip) Or Not Comun_Publico.Nada(Num) Then
            Wh = Wh & Comun_Publico.Construct(Doc, "DOCCPP", "A") & Comun_Publico.Construct(Tip, "TIPCPP", "A") & Comun_Publico.Construct(Num, "NUMCPP", "N")
        End If

        Dim Sql As String = "SELECT * FROM CPP WHERE ESTCPP = 'P' AND TIPCPP = '1' " & Wh
        Dim Ds_Mtop As DataSet = Datos.Sel(Sql)


        For Each Dr_Mtop In Ds_Mtop.Tables(0).Rows
            W_Registro = W_Registro + 1

            Dr_Newd = Datos.New_row("CPP")

            For I = 0 To Dr_Newd.Table.Columns.Count - 1
                Dr_Newd(I) = Dr_Mtop(I)
            Next I

            Dr_Newd("TIPCPP") = "0"
            Dr_Newd("NUMCPP") = Comun_Publico.Contador_Acu(Datos_Doc, "", "G", 7)

            Ds_Pro = Datos.Get_Pro(Datos_Doc, Dr_Mtop("PROCPP"))
            ' Reads the first row that Get_Pro returns, so a supplier code with no record stops
            ' the loop here with an exception. Any orders already converted stay converted.
            Dr_Newd("IVACPP") = Ds_Pro.Tables(0).Rows(0)("IVAPRO")
            Dr_Newd("REQCPP") = Ds_Pro.Tables(0).Rows(0)("REQPRO")

            Datos.Graba("CPP", Dr_Newd, "A")

            ' Unlike the customer version, only the type and header number of the DPP lines
            ' change; their text is left untouched.
            Sql = "UPDATE DPP SET TIPDPP = '0', CDPDPP = " & Dr_Newd("NUMCPP") &
                  " WHERE DOCDPP = '" & Dr_Mtop("DOCCPP") & "' AND TIPDPP = '" & Dr_Mtop("TIPCPP") & "' AND " +
                  "CDPDPP = " & Dr_Mtop("NUMCPP")

            Datos.Sql(Sql, , , True)

            ' Quita totalmente los importes del documento origen

            Version7.Actualiza_Totales_Doc("R", Dr_Mtop("DOCCPP"), Dr_Mtop("TIPCPP"), Dr_Mtop("NUMCPP"), -1, No_Hagas_Activated, True)

            '   Descarga totalmente los artículos del documento destino

            Version7.Actualiza_Totales_Doc("R", Dr_Newd("DOCCPP"), Dr_Newd("TIPCPP"), Dr_Newd("NUMCPP"), -1, No_Hagas_Activated, True)

            Sql = "UPDATE CPP SET TXTCPP = 'PASADO', NRECPP = '" & Dr_Newd("NUMCPP") & "', ESTCPP = 'X' " +
                  "WHERE DOCCPP = '" & Dr_Mtop("DOCCPP") & "' AND TIPCPP = '" & Dr_Mtop("TIPCPP") & "' AND " +
                  "NUMCPP = " & Dr_Mtop("NUMCPP")

            Datos.Sql(Sql, , , True)

        Next Dr_Mtop


        If Not Comun_Publico.Ejecutando_Tarea Then
            MsgBox("Se ha convertido " & W_Registro & " Pedidos")
        End If


    End Sub
    ''' <summary>
    ''' Converts pending supplier orders of type '0' into type '1', numbering them from counter 17.
    ''' As in the customer '0' to '1' case, the tax flags are forced to 'N'.
    ''' </summary>
    Private Sub Cambia_Tipo_Pedido_Proveedor_01(ByVal Fecha As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String)
        Dim Wh As String = ""
        Dim W_Registro As Integer = 0
        Dim Dr_Newd As DataRow
        Dim Dr_Mtop As DataRow
        Dim Datos_Doc As Boolean
        Dim I As Integer

        If Not Comun_Publico.Nada(Fecha) Then
            Wh = Wh & Comun_Publico.Construct(Fecha, "FECCPP", "F")
        End If
        If Not Comun_Publico.Nada(Doc) Or Not Comun_Publico.Nada(Tip) Or Not Comun_Publico.Nada(Num) Then
            Wh = Wh & Comun_Publico.Construct(Doc, "DOCCPP", "A") & Comun_Publico.Construct(Tip, "TIPCPP", "A") & Comun_Publico.Construct(Num, "NUMCPP", "N")
        End If

        Dim Sql As String = "SELECT * FROM CPP WHERE ESTCPP = 'P' AND TIPCPP = '0' " & Wh
        Dim Ds_Mtop As DataSet = Datos.Sel(Sql)


        For Each Dr_Mtop In Ds_Mtop.Tables(0).Rows
            W_Registro = W_Registro + 1

            Dr_Newd = Datos.New_row("CPP")

            For I = 0 To Dr_Newd.Table.Columns.Count - 1
                Dr_Newd(I) = Dr_Mtop(I)
            Next I

            Dr_Newd("TIPCPP") = "1"
            Dr_Newd("NUMCPP") = Comun_Publico.Contador_Acu(Datos_Doc, "", "G", 17)

            Datos.Get_Pro(Datos_Doc, Dr_Mtop("PROCPP"))
            Dr_Newd("IVACPP") = "N"
            Dr_Newd("REQCPP") = "N"

            Datos.Graba("CPP", Dr_Newd, "A")

            Sql = "UPDATE DPP SET TIPDPP = '1', CDPDPP = " & Dr_Newd("NUMCPP") &
                  " WHERE DOCDPP = '" & Dr_Mtop("DOCCPP") & "' AND TIPDPP = '" & Dr_Mtop("TIPCPP") & "' AND " +
                  "CDPDPP = " & Dr_Mtop("NUMCPP")

            Datos.Sql(Sql, , , True)

            ' Quita totalmente los importes del documento origen

            Version7.Actualiza_Totales_Doc("R", Dr_Mtop("DOCCPP"), Dr_Mtop("TIPCPP"), Dr_Mtop("NUMCPP"), -1, No_Hagas_Activated, True)

            '   Descarga totalmente los artículos del documento destino

            Version7.Actualiza_Totales_Doc("R", Dr_Newd("DOCCPP"), Dr_Newd("TIPCPP"), Dr_Newd("NUMCPP"), -1, No_Hagas_Activated, True)

            Sql = "UPDATE CPP SET TXTCPP = 'PASADO', NRECPP = '" & Dr_Newd("NUMCPP") & "', ESTCPP = 'X' " +
                  "WHERE DOCCPP = '" & Dr_Mtop("DOCCPP") & "' AND TIPCPP = '" & Dr_Mtop("TIPCPP") & "' AND " +
                  "NUMCPP = " & Dr_Mtop("NUMCPP")

            Datos.Sql(Sql, , , True)

        Next Dr_Mtop

        If Not Comun_Publico.Ejecutando_Tarea Then
            MsgBox("Se ha convertido " & W_Registro & " Pedidos")
        End If

    End Sub

    ''' <summary>
    ''' Fills missing invoice data on CARTRA rows. For each row whose NFACARTRA is empty, it looks
    ''' up CFC headers whose SRECFC equals CODCARTRA and copies the invoice date and number. Nothing
    ''' runs unless the user answers Yes, and No is the default button.
    ''' </summary>
    Private Sub Actualiza_Cargocan()

        Dim Ds_Car, Ds_Cfc As DataSet
        Dim Dr_Car As DataRow
        Dim With_Record As Boolean
        Dim Casol As Object

        If MsgBox("ACTUALIZAR NÚMEROS DE FACTURA ", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "¿ DESEA CONTINUAR ?") = MsgBoxResult.No Then
            Exit Sub
        End If

        ' CARTRA is read and later saved through Cnn, while the CFC lookup uses Datos.Sel's
        ' default connection.
        Ds_Car = Datos.Sel("SELECT * FROM CARTRA ",, Cnn)

        For Each Dr_Car In Ds_Car.Tables(0).Rows

            ' Rows that already have an invoice number are left alone, so running the process
            ' again touches only rows still unmatched.
            If Not Comun_Publico.Nada(Dr_Car("NFACARTRA"), True) Then Continue For

            Ds_Cfc = Datos.Sel("SELECT * FROM CFC WHERE SRECFC = '" & Dr_Car("CODCARTRA") & "'")

            ' Only the first matching CFC row is used. Without a match, the CARTRA row is neither
            ' changed nor saved.
            If Ds_Cfc.Tables(0).Rows.Count > 0 Then
                Dr_Car("FFACARTRA") = Ds_Cfc.Tables(0).Rows(0)("FECCFC")
                Dr_Car("NFACARTRA") = Ds_Cfc.Tables(0).Rows(0)("NUMCFC")

                Call QuitarNulos(Dr_Car, True)
                Datos.Graba("CARTRA", Dr_Car, , Cnn)
            End If

        Next Dr_Car

        ' This message appears even when no row was updated.
        MsgBox("FIN DEL PROCESO")

    End Sub

End Class
