Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    'La clave es el nombre del control y el resto la i dentro del array de grides

    '___________________________________________________________________________________________________________________
    Private Function Procesa_Funcion_XX(ByVal LParametros_Llamada As String, ByVal Parametros As String, ByVal Funcion As String, ByRef Funcion_Procesada As Boolean) As String


        ' A call text starting with FUN- is reported as an unknown instruction unless it begins
        ' with FUN-ACTLIN or FUN-SI-ES-FASE=. When Ejecutando_Tarea is False a critical message
        ' box is shown and the text is logged; otherwise it is only logged. Funcion_Procesada is
        ' left False, and the result is Traduce_Campos of the full call text.
        Funcion_Procesada = False
        If Mid(LParametros_Llamada, 1, 4) = "FUN-" Then
            If Not (Mid(LParametros_Llamada, 1, 10) = "FUN-ACTLIN" Or Mid(LParametros_Llamada, 1, 15) = "FUN-SI-ES-FASE=") Then
                If Ejecutando_Tarea = False Then
                    MsgBox("*** AVISO IMPORTANTE ****: Instrucción errónea " & vbNewLine & vbNewLine & LParametros_Llamada, MsgBoxStyle.Critical)
                    Depura("**** Instrucción no existente: " + LParametros_Llamada + " ****", False)
                Else
                    Depura("**** Instrucción no existente: " + LParametros_Llamada + " ****", False)
                End If
            End If
        End If
        Procesa_Funcion_XX = Traduce_Campos(LParametros_Llamada, False)

    End Function

    '__________________________________________________________________________________________________________________
    Private Sub Condicion_Clave(ByVal Listado As Boolean, ByRef Cond As String, ByRef Cond_Sql As String, ByRef Campo_Sel As String, ByVal Comita As Boolean)


        Dim Campo As String
        Dim Texto_Clave As String
        Dim i As Short
        Dim Vacio As Boolean
        Dim Lc As String

        ' Lc is the literal delimiter: a single quote when Comita is set, otherwise a double
        ' quote. A delimiter inside a value is doubled, so with Comita the key text A'1 becomes
        ' 'A''1'.
        If Comita Then
            Lc = "'"
        Else
            Lc = """"
        End If
        Vacio = True
        Cond = ""
        Cond_Sql = ""
        Campo_Sel = ""
        '*** Creo la condicion con los campos clave
        For i = 0 To ListaDs.Tables(0).Columns.Count - 1
            ' Walks the list's columns but keeps only those that are also in Campos and are marked
            ' Unique; the first such column is returned in Campo_Sel.
            Campo = ListaDs.Tables(0).Columns(i).ColumnName
            If Campos.Columns.IndexOf(Campo) <> -1 Then
                If Campos.Columns(Campo).Unique = True Then
                    If Campo_Sel = "" Then
                        Campo_Sel = Campo
                    End If
                    Texto_Clave = Texto(Campo).Text
                    ' Vacio stays True only while every key text is empty, which lets a listing
                    ' with no key typed run without a filter (see below).
                    If Not Nada(Texto_Clave, False) Then Vacio = False
                    If Campos.Columns(Campo).DataType.ToString = "System.DateTime" Then
                        If Nada(Texto_Clave, False) Then Texto_Clave = ""
                        Texto_Clave = Texto_Clave.Replace(Lc, Lc & Lc)
                        ' In listing mode Cond is built in report-formula syntax with {Fic.Campo}
                        ' references, while Cond_Sql gets the same test in SQL. Outside listing
                        ' mode only Cond is filled, in SQL form, and Cond_Sql stays empty.
                        If Listado Then
                            Cond = Cond + Construct(Texto_Clave, "{" + Fic + "." + Campo + "}", "F", True)
                            Cond_Sql = Cond_Sql + " AND " + Campo + " = " + Lc + Texto_Clave + Lc
                        Else
                            Cond = Cond + " AND " + Campo + " = " + Lc + Texto_Clave + Lc
                        End If
                    ElseIf Campos.Columns(Campo).DataType.ToString = "System.String" Then
                        If Nada(Texto_Clave, False) Then Texto_Clave = ""
                        Texto_Clave = Texto_Clave.Replace(Lc, Lc & Lc)
                        If Listado Then
                            Cond = Cond + " AND {" + Fic + "." + Campo + "} = " + Lc + Texto_Clave + Lc
                            Cond_Sql = Cond_Sql + " AND " + Campo + " = " + Lc + Texto_Clave + Lc
                        Else
                            Cond = Cond + " AND " + Campo + " = " + Lc + Texto_Clave + Lc
                        End If
                    Else
                        ' An empty numeric key compares against 0. For the report formula commas
                        ' become dots, so 12,5 is written as 12.5, whereas the SQL forms go
                        ' through Valor_Str.
                        If Nada(Texto_Clave, False) Then Texto_Clave = "0"
                        If Listado Then
                            Texto_Clave = Replace(Texto_Clave, ",", ".")
                            Cond = Cond + " AND {" + Fic + "." + Campo + "} = " + Texto_Clave
                            Cond_Sql = Cond_Sql + " AND " + Campo + " = " + Valor_Str(Texto_Clave)
                        Else
                            Cond = Cond + " AND " + Campo + " = " + Valor_Str(Texto_Clave)
                        End If
                    End If
                End If
            End If
        Next
        ' Each fragment was appended with a leading AND, and Quita_and is applied to the joined
        ' text.
        Cond = Quita_and(Cond)
        Cond_Sql = Quita_and(Cond_Sql)
        ' A listing whose key fields are all empty gets no condition at all, rather than one that
        ' matches empty or zero keys.
        If Vacio And Listado Then
            Cond = ""
            Cond_Sql = ""
        End If
        Cond = Trim(Cond)
        Cond_Sql = Trim(Cond_Sql)
    End Sub
    '__________________________________________________________________________________________________________________
    Private Function Existe_Clave() As Boolean


        Dim Cond As String
        Dim Cond_Sql As String
        Dim Campo_Sel As String

        ' Builds the SQL form with double-quoted literals and leaves the condition in
        ' Select_Actual.
        Condicion_Clave(False, Cond, Cond_Sql, Campo_Sel, False)
        Select_Actual = Cond
        ' The key exists when at least one row of Fic matches the current text of every key field.
        If Valor(Sql_Sel_Dr("SELECT COUNT(*) FROM " + Fic + " WHERE " + Cond, Cnn)) = 0 Then
            Existe_Clave = False
        Else
            Existe_Clave = True
        End If

    End Function
    '__________________________________________________________________________________________________________________
    Private Function Existe_Clave_Grid(ByVal Grid_Num As Short) As Boolean


        Dim SqlWhere As String
        Dim Campo As String
        Dim i As Short
        Dim Texto_Clave As String
        Dim Clave_Campo As String

        Clave_Campo = ""
        SqlWhere = ""
        '*** Creacion de la condicion con los campos clave
        For i = 0 To Campos_Grid(Grid_Num).Columns.Count - 1
            ' Unlike Condicion_Clave, the key columns come straight from this grid's Campos_Grid
            ' schema, while the values are still read from the form's textboxes through Texto.
            ' String and date literals are double-quoted, with embedded quotes doubled.
            Campo = Campos_Grid(Grid_Num).Columns(i).ColumnName
            If Campos_Grid(Grid_Num).Columns(Campo).Unique = True Then
                If Clave_Campo = "" Then Clave_Campo = Campo
                Texto_Clave = Texto(Campo).Text

                Select Case Campos_Grid(Grid_Num).Columns(Campo).DataType.ToString
                    Case "System.String"
                        If Nada(Texto_Clave, False) Then Texto_Clave = ""
                        Texto_Clave = Texto_Clave.Replace("""", """""")
                        SqlWhere = SqlWhere + " AND " + Campo + " = " + """" + Texto_Clave + """"

                    Case "System.Int32", "System.Int16", "System.Single", "System.Double", "System.Decimal", "System.Byte"
                        ' A numeric key that is empty or not numeric is compared as 0, so the text
                        ' abc matches the row whose key is 0.
                        If Not IsNumeric(Texto_Clave) Or Nada(Texto_Clave, False) Then Texto_Clave = "0"
                        SqlWhere = SqlWhere + " AND " + Campo + " = " + Texto_Clave

                    Case "System.DateTime"
                        If Nada(Texto_Clave, False) Then Texto_Clave = ""
                        Texto_Clave = Texto_Clave.Replace("""", """""")
                        SqlWhere = SqlWhere + " AND " + Campo + " = " + """" + Texto_Clave + """"

                    Case Else
                        ' Types not listed above go through Valor_Str after an empty text is
                        ' defaulted to 0.
                        If Nada(Texto_Clave, False) Then Texto_Clave = "0"
                        SqlWhere = SqlWhere + " AND " + Campo + " = " + Valor_Str(Texto_Clave)

                End Select
            End If
        Next
        SqlWhere = Quita_and(SqlWhere)

        'verificamos si no esta repetido
        Select_Actual = SqlWhere
        ' The condition is also left in Select_Actual; the result is True when the grid's own
        ' table already holds a row with this key.
        If Valor(Sql_Sel_Dr("SELECT COUNT(*) FROM " + Grid(Grid_Num).Fic + " WHERE " + SqlWhere, Cnn)) = 0 Then
            Existe_Clave_Grid = False
        Else
            Existe_Clave_Grid = True
        End If
        Existe_Clave_Grid = Existe_Clave_Grid

    End Function
    '____________________________________________________________________________________________
    Private Function Clave_Grid_Vacia(ByVal Grid_Num As Short) As Boolean

        Dim Campo As String
        Dim i As Short
        Dim ClaveVacia As Boolean

        ' True when no unique column of the grid has a non-empty textbox, which includes a grid
        ' with no unique columns at all.
        ClaveVacia = True
        '*** Creacion de la condicion con los campos clave
        For i = 0 To Campos_Grid(Grid_Num).Columns.Count - 1
            Campo = Campos_Grid(Grid_Num).Columns(i).ColumnName
            If Campos_Grid(Grid_Num).Columns(Campo).Unique = True Then
                If Not Nada(Texto(Campo).Text, False) Then
                    ClaveVacia = False
                End If
            End If
        Next
        Clave_Grid_Vacia = ClaveVacia
    End Function
    '_______________________________________________________________________________________________________________
    Private Function Label(ByVal Nombre As String) As System.Windows.Forms.Label

        Dim R As String

        ' The markers # and @ are stripped and LBL is prefixed, so #NOMBRE is looked up as
        ' LBLNOMBRE in ILbl, whose entry selects the control in MLbl.
        R = Replace(Replace(Nombre, "#", ""), "@", "")
        R = "LBL" + R
        Try
            Label = MLbl(ILbl(R))
        Catch ex As Exception
            ' Only error number 5 produces a message naming the missing label and the screen;
            ' every failure returns Nothing.
            If Err.Number = 5 Then
                MsgBox("<<AVISO>> Fallo en la configuración de labels. El label " & Nombre & " no existe en " & Pantalla, MsgBoxStyle.Critical)
            End If
            Label = Nothing
        End Try

    End Function

    Public Function Existe_Label(ByVal Nombre As String) As Boolean


        ' Applies the same name normalisation as Label, so a True result means Label will find the
        ' control.
        If Nombre = "" Then
            Existe_Label = False
            Exit Function
        End If
        If ILbl.Contains("LBL" + Replace(Replace(Nombre, "#", ""), "@", "")) Then
            Existe_Label = True
        Else
            Existe_Label = False
        End If


    End Function
    '_______________________________________________________________________________________________________________
    Public Function Texto(ByVal Nombre As String) As MiTextbox

        Dim Ptoexc As Short
        Dim R As String

        ' Resolution order: with no Pantalla a new unattached textbox is returned; a name
        ' containing ! refers to a grid; otherwise the stripped name is looked up in ITxt and
        ' MTxt.
        R = Replace(Replace(Nombre, "#", ""), "@", "")

        'Vemos si el campo pertenece a un grid
        Ptoexc = InStr(R, "!")

        If Pantalla = "" Then
            Texto = New MiTextbox
            Texto = Texto
            Exit Function
        End If

        'El control pertenece a un grid
        If Ptoexc > 0 Then
            Texto = New MiTextbox
            ' !ULTTXT returns the last textbox typed into, or an empty new textbox when none is
            ' recorded.
            If Nombre = "!ULTTXT" Then
                If Last_Texto_Tecleado = "" Then
                Else
                    Texto = MTxt(ITxt(Last_Texto_Tecleado))
                End If
            Else
                ' For Grid!Column, the part before ! is resolved through Gi to a grid number, and
                ' up to 20 characters after it name the column. The current row's value is copied
                ' into a new textbox, so setting its Text does not change the grid.
                Texto.Text = Texto_Grd(Gi(Mid(R, 1, Ptoexc - 1)), Mid(R, Ptoexc + 1, 20))
            End If


            Exit Function
        End If

        Try
            Texto = MTxt(ITxt(R))
        Catch ex As Exception
            ' As in Label, only error 5 shows a message; other failures return Nothing without
            ' one.
            If Err.Number = 5 Then
                MsgBox("<<AVISO>> Fallo en la configuración de textos. El texto " & Nombre & " no existe en " & Pantalla, MsgBoxStyle.Critical)
            End If
            Texto = Nothing
        End Try

    End Function

    Public Function TextoText(Nombre As String) As String

        ' Only @ is removed here, and Existe_Texto also drops #; an unknown control yields an
        ' empty string instead of a failed lookup.
        Nombre = Replace(Nombre, "@", "")
        If Existe_Texto(Nombre) Then
            TextoText = Texto(Nombre).Text
        Else
            TextoText = ""
        End If

    End Function

    Public Function LabelText(Nombre As String) As String

        ' Same pattern as TextoText for labels: an unknown name gives an empty string.
        Nombre = Replace(Nombre, "@", "")
        If Existe_Label(Nombre) Then
            LabelText = Label(Nombre).Text
        Else
            LabelText = ""
        End If

    End Function

    Public Function Existe_Texto(ByVal Nombre As String) As Boolean
        Dim R As String

        If Nombre = "" Then
            Existe_Texto = False
            Exit Function
        End If

        R = Replace(Replace(Nombre, "#", ""), "@", "")
        ' This is a plain membership test on ITxt, so it does not recognise the grid references
        ' with ! that Texto resolves separately.
        If ITxt.Contains(R) Then
            Existe_Texto = True
        Else
            Existe_Texto = False
        End If

    End Function
    '_______________________________________________________________________________________-
    Public Function Boton(ByVal Nombre As String) As MiButton
        Try
            ' The name is used exactly as given, without the # and @ stripping that Existe_Boton
            ' applies. An unknown name returns Nothing, with a message only for error 5.
            Boton = MBot(IBot(Nombre))
        Catch ex As Exception
            If Err.Number = 5 Then
                MsgBox("AVISO: El botón " + Nombre + " no existe.", MsgBoxStyle.Critical)
            End If
            Boton = Nothing
        End Try
    End Function
    '_______________________________________________________________________________________-
    Private Function Existe_Boton(ByVal Nombre As String) As Boolean

        If Nombre = "" Then
            Existe_Boton = False
            Exit Function
        End If
        ' An empty name is never a button; otherwise # and @ are removed before the IBot lookup.
        If IBot.Contains(Replace(Replace(Nombre, "#", ""), "@", "")) Then
            Existe_Boton = True
        Else
            Existe_Boton = False
        End If
    End Function
    '_______________________________________________________________________________________-
    Private Function Existe_Combo(ByVal Nombre As String) As Boolean

        If Nombre = "" Then
            Existe_Combo = False
            Exit Function
        End If
        ' Combo names are checked in ICom after the same # and @ stripping.
        If ICom.Contains(Replace(Replace(Nombre, "#", ""), "@", "")) Then
            Existe_Combo = True
        Else
            Existe_Combo = False
        End If
    End Function
    '_______________________________________________________________________________________________________________
    Private Function Texto_Grd(ByVal Grid_Num As Short, ByVal Nombre As String) As String

        Dim Columna As Short

        Try
            ' Returns the cell of the grid's current row in the named column when the grid's data
            ' has rows; with no rows, or after any exception, the function ends returning Nothing.
            If GridDs(Grid_Num).Tables(0).Rows.Count > 0 Then
                Columna = GridDs(Grid_Num).Tables(0).Columns.IndexOf(Nombre)

                Texto_Grd = Grid(Grid_Num).Item(Grid(Grid_Num).CurrentRowIndex, Columna)
                Exit Function
            Else
                Texto_Grd = ""
            End If
        Catch ex As Exception
        End Try
        Texto_Grd = Nothing

    End Function


    'Ejecuta las funciones de Actualizar Linea
    Private Sub Procesa_Funciones_ActLin(ByVal Acciones As String, ByVal Ant As DataTable, ByVal Nue As DataTable, ByVal Num_Grid As Short)


        ' Get_Partes splits Acciones into parts, and the scan starts at index 1, so element 0 is
        ' never examined. Each part containing FUN-ACTLIN is tested against every ACTLIN code
        ' independently, so one part may trigger several updates.
        Dim I As Short

        Dim I1 As Double
        Dim I2 As Double
        Dim I3 As Double
        Dim I4 As Double
        Dim I5 As Double
        Dim I6 As Double

        Dim N1 As String
        Dim N2 As String
        Dim F As String
        Dim Tip As String
        Dim Tmp As String
        Dim Opc As String

        Dim Partes() As String

        'Cargamos las acciones
        Partes = Get_Partes(Acciones)

        'Buscamos alguna instrucción de ACTLIN
        For I = 1 To UBound(Partes)
            Tmp = Partes(I)
            If InStr(Tmp, "FUN-ACTLIN") > 0 Then
                'Encontramos una acción, 
                '====================
                'DASIENT
                '====================
                If Not SqlServer And InStr(Tmp, "ACTLIN-DAS") > 0 Then
                    Call ActLin_Pre(Ant, Nue)
                End If

                '====================
                'DDCVTA DDPCOMP
                '====================
                If Not SqlServer And InStr(Tmp, "ACTLIN-DDC") > 0 Then
                    ' Header values come from textboxes named by a prefix followed by Fic, such as
                    ' NRE plus Fic. VD0 is optional, and the type defaults to empty when it is
                    ' absent.
                    N1 = Texto("NRE" & Fic).Text
                    N2 = Texto("SRE" & Fic).Text
                    If Existe_Texto("VD0" & Fic) Then
                        Tip = Texto("VD0" & Fic).Text
                    Else
                        Tip = ""
                    End If
                    F = Texto("FEC" & Fic).Text
                    ' DDC takes the party from the CLI field, whereas DDP below takes it from PRO;
                    ' Valor_00 converts each text to a number.
                    I1 = Valor_00(Texto("CLI" & Fic).Text)
                    I2 = Valor_00(Texto("MON" & Fic).Text)
                    I3 = Valor_00(Texto("DCO" & Fic).Text)
                    I4 = Valor_00(Texto("DPP" & Fic).Text)
                    I5 = Valor_00(Texto("DES" & Fic).Text)
                    I6 = Valor_00(Texto("DIE" & Fic).Text)
                    Opc = ""
                    ActLin_Ddc_Ddp_Access(Ant, Nue, True, True, True, True, True, True, True, N1, N2, Tip, F, I1, I2, I3, I4, I5, I6, Opc)

                End If
                '====================
                'DDPCOMP
                '====================
                If Not SqlServer And InStr(Tmp, "ACTLIN-DDP") > 0 Then
                    N1 = Texto("NRE" & Fic).Text
                    N2 = Texto("SRE" & Fic).Text
                    If Existe_Texto("VD0" & Fic) Then
                        Tip = Texto("VD0" & Fic).Text
                    Else
                        Tip = ""
                    End If
                    F = Texto("FEC" & Fic).Text
                    I1 = Valor_00(Texto("PRO" & Fic).Text)
                    I2 = Valor_00(Texto("MON" & Fic).Text)
                    I3 = Valor_00(Texto("DCO" & Fic).Text)
                    I4 = Valor_00(Texto("DPP" & Fic).Text)
                    I5 = Valor_00(Texto("DES" & Fic).Text)
                    I6 = Valor_00(Texto("DIE" & Fic).Text)
                    Opc = ""
                    ' Only the DDP branch passes an option, the screen name, and only when the
                    ' screen is M-STO.
                    If Pantalla = "M-STO" Then Opc = Pantalla
                    ActLin_Ddc_Ddp_Access(Ant, Nue, True, True, True, True, True, True, True, N1, N2, Tip, F, I1, I2, I3, I4, I5, I6, Opc)

                End If
                '====================
                'ACTLIN-DMO   MOVIN
                '====================
                If Not SqlServer And InStr(Tmp, "ACTLIN-DMO") > 0 Then
                    ActLin_Dmo(Ant, Nue)
                End If

                'ACTLIN-DCT   NUESTRA VENTA/ FACTURA DE VENTA
                If InStr(Tmp, "ACTLIN-DCT") > 0 Then
                    ' DCT and DPT share one routine and differ only in the E or R code passed to
                    ' it.
                    ActLin_Ddctc_Ddptc(Ant, Nue, "E", "")
                End If

                If InStr(Tmp, "ACTLIN-DPT") > 0 Then
                    ActLin_Ddctc_Ddptc(Ant, Nue, "R", "")
                End If

                '====================
                'LISTIN ABONOS Y CARGOS
                '====================
                If Not SqlServer And InStr(Tmp, "ACTLIN-RTC") > 0 Then
                    ActLin_Dortc(Ant, Nue)
                End If

                '====================
                'LISTIN EXTRAORDINARIO 
                '====================
                If Not SqlServer And InStr(Tmp, "ACTLIN-RTE") > 0 Then
                    ActLin_Dorte(Ant, Nue)
                End If

                '====================
                'LISTIN RESUMEN MENSUALES
                '====================
                If Not SqlServer And InStr(Tmp, "ACTLIN-RTM") > 0 Then
                    ActLin_Dortm(Ant, Nue)
                End If

            End If

        Next


    End Sub

    Private Function Tab_Act() As Short

        ' With no tabs configured the current tab is 0; otherwise it is the tab control's selected
        ' index.
        If Tabs = 0 Then
            Tab_Act = 0
        Else
            Tab_Act = Tab.SelectedIndex
        End If

    End Function

End Class
