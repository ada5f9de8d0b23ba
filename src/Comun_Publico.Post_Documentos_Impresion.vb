Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Partial Module Comun_Publico

    ''' <summary>
    ''' Marks the documents a listing has just printed, setting IMSONCRC, IMSONCPC, IMSONCAC or
    ''' IMSONCFC to 'S'. A block runs only when Condiciones is not empty, contains the table prefix
    ''' with a dot, and the upper-cased listing path contains the prefix with an underscore. For
    ''' example, "{CRC.NUMCRC} = 5" printed with a CRC_ listing marks that budget. The Condiciones
    ''' test is case-sensitive and the path test is not.
    ''' </summary>
    Public Sub Post_Documentos_Impresion(ByVal Tablas As String, ByVal Condiciones As String, ByVal Path_Listado As String)
        Dim Ds As DataSet
        Dim R As DataRow
        Dim Condicion As String
        Dim Imp_Cli As Boolean

        ' The condition is converted from Crystal syntax once and shared by all four blocks. Only
        ' the CFC block, which runs last, rewrites it further.
        Condicion = Condicion_Crystal_Sql(Condiciones)
        If Len(Condiciones) > 0 And InStr(Condiciones, "CRC.") > 0 And InStr(UCase(Path_Listado), "CRC_") > 0 Then 'No contemplo las condiciones fijas en los listados desde el buscador Entonces
            ' Listings whose path contains CRC_XXX print without marking anything.
            If Not InStr(UCase(Path_Listado), "CRC_XXX") > 0 Then
                ' Tablas goes straight after FROM, so it can hold a join. Rows already marked 'S'
                ' are filtered out, so reprinting does not rewrite them.
                Ds = Sel("SELECT DISTINCT DOCCRC,TIPCRC,NUMCRC FROM " & Tablas & " WHERE (" & Condicion & ") AND IMSONCRC <> 'S'")
                For Each R In Ds.Tables(0).Rows
                    ' Each distinct key is updated on its own. Text keys use & "" to turn nulls
                    ' into "" and have their quotes doubled, while the number is pasted as it is.
                    Sql("UPDATE CRC SET IMSONCRC = 'S' WHERE DOCCRC = '" & Replace(R("DOCCRC") & "", "'", "''") & "' AND TIPCRC = '" & Replace(R("TIPCRC") & "", "'", "''") & "' AND NUMCRC = " & R("NUMCRC"))
                Next
            End If
        End If

        ' Order listings are also recognised by PED_ in the path, not only by CPC_.
        If Len(Condiciones) > 0 And InStr(Condiciones, "CPC.") > 0 And (InStr(UCase(Path_Listado), "CPC_") > 0 Or InStr(UCase(Path_Listado), "PED_") > 0) Then 'No contemplo las condiciones fijas en los listados desde el buscador Entonces
            ' Paths containing CPC_15 are left out of marking.
            If Not InStr(UCase(Path_Listado), "CPC_15") > 0 Then 'Listado solo para CPC. Está puesto en InStr(UCase(Path_Listado), "CPC_") pero para optimizar el Post_Documentos_Impresion  debo añadir una opción
                Ds = Sel("SELECT DISTINCT DOCCPC,TIPCPC,NUMCPC FROM " & Tablas & " WHERE (" & Condicion & ") AND IMSONCPC <> 'S'")
                For Each R In Ds.Tables(0).Rows
                    Sql("UPDATE CPC SET IMSONCPC = 'S' WHERE DOCCPC = '" & Replace(R("DOCCPC") & "", "'", "''") & "' AND TIPCPC = '" & Replace(R("TIPCPC") & "", "'", "''") & "' AND NUMCPC = " & R("NUMCPC"))
                Next
            End If
        End If

        If Len(Condiciones) > 0 And InStr(Condiciones, "CAC.") > 0 And InStr(UCase(Path_Listado), "CAC_") > 0 Then 'No contemplo las condiciones fijas en los listados desde el buscador Entonces
            ' CAC_XXX and CAC_510 listings mark no delivery notes.
            If Not (InStr(UCase(Path_Listado), "CAC_XXX") > 0 Or InStr(UCase(Path_Listado), "CAC_510") > 0) Then 'Los CAC_510 se marcan con CFC. 
                Imp_Cli = True
                ' For one company check combined with three specific user codes, Imp_Cli becomes
                ' False. The query still runs, but the loop then updates nothing.
                If Empresa("BELDERIX") And (Glo_Usu = "SALIZQ" Or Glo_Usu = "SALDER" Or Glo_Usu = "SALTRE") Then 'Quito los registros de los clientes de Valencia pero Campos viene con CAC.
                    Imp_Cli = False
                End If
                Ds = Sel("SELECT DISTINCT DOCCAC,TIPCAC,NUMCAC,CLICAC FROM " & Tablas & " WHERE (" & Condicion & ") AND IMSONCAC <> 'S'")
                For Each R In Ds.Tables(0).Rows
                    If Imp_Cli = True Then
                        Sql("UPDATE CAC SET IMSONCAC = 'S' WHERE DOCCAC = '" & Replace(R("DOCCAC") & "", "'", "''") & "' AND TIPCAC = '" & Replace(R("TIPCAC") & "", "'", "''") & "' AND NUMCAC = " & R("NUMCAC"))
                    End If
                Next
            End If
        End If
        If Len(Condiciones) > 0 And InStr(Condiciones, "CFC.") > 0 And InStr(UCase(Path_Listado), "CFC_") > 0 Then 'No contemplo las condiciones fijas en los listados desde el buscador Entonces
            If Not (InStr(UCase(Path_Listado), "CFC_XXX") > 0) Then 'Los CFC_510 se marcan con CAC.
                ' The text must match "CLI.IMPFACCLI = 'S'" exactly, spaces included. It is
                ' replaced by a subquery, so customers count unless their IMPFACCLI is 'N'.
                Condicion = Replace(Condicion, "CLI.IMPFACCLI = 'S'", " CLICFC NOT IN (SELECT CODCLI FROM CLI WHERE IMPFACCLI = 'N')")
                ' FECCFC and CLICFC are fetched only so they can be passed to the accounting link
                ' below.
                Ds = Sel("SELECT DISTINCT DOCCFC,TIPCFC,NUMCFC,FECCFC,CLICFC FROM " & Tablas & " WHERE (" & Condicion & ") AND IMSONCFC <> 'S'")
                For Each R In Ds.Tables(0).Rows
                    Sql("UPDATE CFC SET IMSONCFC = 'S' WHERE DOCCFC = '" & Replace(R("DOCCFC") & "", "'", "''") & "' AND TIPCFC = '" & Replace(R("TIPCFC") & "", "'", "''") & "' AND NUMCFC = " & R("NUMCFC"))
                    ' The setting is read again for each invoice. Every marked invoice is linked
                    ' on its own, with each from/to pair set to that invoice's type, date, number
                    ' and customer.
                    If Par("ENLACFCAUT") = "S" Then
                        ' Glo_Automatico is True only around this call.
                        Glo_Automatico = True
                        Call Version7.Enlace_Conta(Glo_Usu, "E", R("TIPCFC"), R("FECCFC"), R("FECCFC"), R("NUMCFC"), R("NUMCFC"), R("CLICFC"), R("CLICFC"), True)
                        Glo_Automatico = False
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a Crystal selection formula into SQL WHERE text. * becomes the % wildcard, braces are
    ''' dropped ({CRC.NUMCRC} becomes CRC.NUMCRC), and double quotes become single quotes. " in ...
    ''' to " becomes " BETWEEN ... AND ". These replacements are case-sensitive and also act inside
    ''' string literals.
    ''' </summary>
    Public Function Condicion_Crystal_Sql(ByVal Condicion As String) As String
        Dim Pos As Int16

        Condicion = Replace(Condicion, "*", "%")
        Condicion = Replace(Condicion, "{", "")
        Condicion = Replace(Condicion, "}", "")
        Condicion = Replace(Condicion, Chr(34), "'")
        Condicion = Replace(Condicion, " in ", " BETWEEN ") 'Cambio en carga de FE_Presenta entre un intervalo de fechas
        Condicion = Replace(Condicion, " to ", " AND ") 'Cambio en carga de FE_Presenta entre un intervalo de fechas
        ' Date literals are expected as " Date (YYYY,MM,DD)" with two-digit month and day, because
        ' the offsets 7, 12, 15 and 18 assume that layout. SQL Server gets 'DD/MM/YYYY' and other
        ' databases get #YYYY/MM/DD#. Each pass removes one " Date", so the loop ends.
        Pos = InStr(Condicion, " Date")
        While Pos > 0
            If SqlServer Then
                Condicion = Mid(Condicion, 1, Pos) & "'" & Mid(Condicion, Pos + 15, 2) & "/" & Mid(Condicion, Pos + 12, 2) & "/" & Mid(Condicion, Pos + 7, 4) & "'" & Mid(Condicion, Pos + 18, Len(Condicion))
            Else
                Condicion = Mid(Condicion, 1, Pos) & "#" & Mid(Condicion, Pos + 7, 4) & "/" & Mid(Condicion, Pos + 12, 2) & "/" & Mid(Condicion, Pos + 15, 2) & "#" & Mid(Condicion, Pos + 18, Len(Condicion))
            End If
            Pos = InStr(Condicion, " Date")
        End While
        Condicion_Crystal_Sql = Condicion
    End Function

    ''' <summary>
    ''' Looks up a cached report by an exact FilePath match and returns its index, or 0 when none
    ''' matches. The search starts at 1, so slot 0 never counts as a hit.
    ''' </summary>
    Public Function Rpts_Ram_Cargado(ByVal Listado As String) As Short

        For W_Cont As Int16 = 1 To UBound(Rpts)
            If Rpts(W_Cont).FilePath = Listado Then
                Depura("VISTA PREVIA RAM:" & Rpts(W_Cont).FilePath & " Impresora :" & Rpts(W_Cont).PrintOptions.PrinterName & ": Papel:" & Rpts(W_Cont).PrintOptions.PaperSize.ToString, False)
                Return (W_Cont)
            End If
        Next
        Return (0)
    End Function

    ''' <summary>
    ''' Caches a report together with its fixed condition and its copy count in three arrays that
    ''' grow in step. An index returned by Rpts_Ram_Cargado therefore also addresses
    ''' RptsCondicionFija and RptsCopias. Nothing is cached in development mode, without SqlServer,
    ''' or for two company checks.
    ''' </summary>
    Public Sub Rpts_Ram_Añade(ByVal Rpt As ReportDocument, ByVal Condicion_Fija As String, ByVal Copias As String)

        If Not (Glo_DesarrolloBraletro Or SqlServer = False) Then
            If Not (Empresa("ELLETEC") Or Empresa("PRIDEVIK")) Then
                ' The cached document is stored with no selection formula. Its fixed condition is
                ' kept separately in RptsCondicionFija.
                Rpt.RecordSelectionFormula = ""
                ReDim Preserve Rpts(UBound(Rpts) + 1)
                Rpts(UBound(Rpts)) = Rpt
                ReDim Preserve RptsCondicionFija(UBound(RptsCondicionFija) + 1)
                RptsCondicionFija(UBound(RptsCondicionFija)) = Cadena(Condicion_Fija)
                ReDim Preserve RptsCopias(UBound(RptsCopias) + 1)
                RptsCopias(UBound(RptsCopias)) = Cadena(Copias)
                ' An empty copy count is stored as "1".
                If Nada(RptsCopias(UBound(RptsCopias))) Then
                    RptsCopias(UBound(RptsCopias)) = "1"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prints a listing. A customer email found in the SQL condition is added to
    ''' Comm_Pantalla_Acciones, and the listing file is searched for in three folders. If a file is
    ''' found it prints straight away through Imprime. Otherwise the arguments go through the Comm_
    ''' globals to FR_IMPRIMIR.
    ''' </summary>
    Public Sub Imprimir(ByVal Listado As String, ByVal Condiciones_Crystal As String, ByVal Condiciones_Sql As String, ByVal Impresora As String, ByVal Formulas As String, ByVal Copias As String, ByVal Modal As Boolean)
        Dim W_Fr_Imprimir As New FR_IMPRIMIR
        Dim Encontrado As Boolean
        Dim Path_Desarrollo As String
        Dim Campo As String
        Dim Campo_Ini As Short
        Dim Campo_Fin As Short
        Dim Ds As DataSet

        Depura("LISTADO: " & Listado & " Condiciones : " & Condiciones_Sql & " | " & Condiciones_Crystal, False)

        ' Removing the table prefixes turns "(CAC.CLICAC = 25)" into "(.CLI = 25)". The text after
        ' ".CLI = " up to the next ")" (here "25") is then used as CODCLI without quotes.
        Campo = ""
        Campo = Condiciones_Sql
        Campo = Replace(Campo, "CAR", "")
        Campo = Replace(Campo, "CRC", "")
        Campo = Replace(Campo, "CPC", "")
        Campo = Replace(Campo, "CAC", "")
        Campo = Replace(Campo, "CFC", "")
        Campo_Ini = InStr(Campo, ".CLI = ")
        If Campo_Ini <> 0 Then
            Campo_Ini = Campo_Ini + 7
            Campo_Fin = InStr(Campo_Ini, Campo, ")")
            If Campo_Fin <> 0 Then
                Ds = Sel("SELECT EMACLI AS EMAIL FROM CLI WHERE CODCLI = " & Mid(Campo, Campo_Ini, Campo_Fin - Campo_Ini))
                If Ds.Tables(0).Rows.Count > 0 Then
                    ' Comm_Pantalla_Acciones is only appended to here, so assignments build up on
                    ' whatever it already holds.
                    Comm_Pantalla_Acciones = Comm_Pantalla_Acciones & "(FUN-ASIGNACION=EMAIL|" & Ds.Tables(0).Rows(0).Item("EMAIL") & ")"
                End If
            End If
        End If
        ' Campo_Ini is reused as a counter from 1 to 3 over the candidate paths, and the first one
        ' that exists wins. Without SqlServer, candidates 2 and 3 are the same folder.
        Encontrado = False
        Campo_Ini = 1
        Do While Campo_Ini <= 3
            If Campo_Ini = 1 Then 'Windows 7
                Path_Desarrollo = Glo_Path & Listado
            End If
            If Campo_Ini = 2 Then 'Servidor Braletro-7 (vista previas integradas en el menú):
                If SqlServer Then
                    Path_Desarrollo = AppDrive & "\BRALETRO-S7\" & Listado
                Else
                    Path_Desarrollo = AppDrive & "\WSOFYS-7\" & Listado
                End If
            End If
            If Campo_Ini = 3 Then 'Servidor Braletro-10 (vista previas integradas en el menú):
                If SqlServer Then
                    Path_Desarrollo = AppDrive & "\BRALETRO-10\" & Listado
                Else
                    Path_Desarrollo = AppDrive & "\WSOFYS-7\" & Listado
                End If
            End If
            If Existe_fic(Path_Desarrollo) Then
                Encontrado = True
                Exit Do
            End If
            Campo_Ini = Campo_Ini + 1
        Loop
        ' The CAR listing also gets the email subject and message from the EMACARASU and EMACARMEN
        ' settings.
        If Listado = "CAR" Then
            Comm_Pantalla_Acciones = Comm_Pantalla_Acciones & "(FUN-ASIGNACION=ASUNTO|" & Par("EMACARASU") & ")"
            Comm_Pantalla_Acciones = Comm_Pantalla_Acciones & "(FUN-ASIGNACION=MENSAJE|" & Par("EMACARMEN") & ")"
        End If
        If Encontrado Then
            ' The sixth argument of Imprime is passed as "". The form created above is disposed of
            ' without being shown.
            Call Imprime(Listado, Condiciones_Crystal, Condiciones_Sql, Impresora, Formulas, "", Copias, Modal)
            W_Fr_Imprimir.Dispose()
        Else
            Comm_Listado = Listado
            Comm_Par1 = Condiciones_Crystal
            Comm_Par1b = Condiciones_Sql
            Comm_Par2 = Impresora
            Comm_Par3 = Formulas
            Comm_Par4 = Copias
            ' A modal form is disposed of after it closes. A modeless form is left open and is not
            ' disposed of here.
            If Modal Then
                W_Fr_Imprimir.ShowDialog()
                W_Fr_Imprimir.Dispose()
            Else
                W_Fr_Imprimir.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the first table of the data set as tab-separated text, with an optional header line.
    ''' Nombres_Columnas picks columns by name; when it is empty, every column is written in order.
    ''' Inside this sub, Datos is the DataSet parameter.
    ''' </summary>
    Public Sub Exportar_Tabulaciones(Fichero As String, Datos As DataSet, Abrir_Fic As String, Titulos_Columnas As String, Nombres_Columnas As String)
        Dim Lin As String
        Dim Campos() As String
        Dim Campos_Aux() As String
        Dim r As DataRow
        Dim I As Int16

        If Datos.Tables.Count = 0 Then
            MsgBox("Selección de datos incorrecta")
            Exit Sub
        End If

        ' File number 1 is fixed, and the Finally block closes it even if writing fails.
        FileOpen(1, Fichero, OpenMode.Output)
        Try
        If Titulos_Columnas <> "" Then
            Lin = ""
            Campos = Get_Campos_Coma(Titulos_Columnas)
            ' Get_Campos_Coma results are read from index 1. The header's trailing tab is removed,
            ' but data lines keep theirs.
            For I = 1 To UBound(Campos)
                Lin = Lin & Campos(I) & vbTab
            Next
            Lin = Mid(Lin, 1, Len(Lin) - 1)
            PrintLine(1, Lin)
        End If
        Nombres_Columnas = Quita_Intros(Nombres_Columnas)
        Campos_Aux = Get_Campos_Coma(Nombres_Columnas)
        For I = 1 To UBound(Campos_Aux)
            Campos_Aux(I) = Cadena(Campos_Aux(I))
        Next
        Dim Ultima As Integer
        For Each r In Datos.Tables(0).Rows
            Lin = ""
            If Nombres_Columnas <> "" Then Ultima = UBound(Campos_Aux) - 1 Else Ultima = r.Table.Columns.Count - 1
            For I = 0 To Ultima
                If Nombres_Columnas <> "" Then
                    ' String values become "" for null, and their line breaks become spaces. CR is
                    ' replaced first, so "a", CRLF, "b" becomes "a  b" with two spaces. Double
                    ' quotes become single quotes, and the value is wrapped in single quotes.
                    ' These edits are written back into the caller's DataRow.
                    If r.Table.Columns.Item(Campos_Aux(I + 1)).DataType.ToString = "System.String" Then
                        If r.Item(Campos_Aux(I + 1)) Is System.DBNull.Value Then r.Item(Campos_Aux(I + 1)) = ""
                        r.Item(Campos_Aux(I + 1)) = Replace(r.Item(Campos_Aux(I + 1)), vbCr, " ")
                        If r.Item(Campos_Aux(I + 1)) Is System.DBNull.Value Then r.Item(Campos_Aux(I + 1)) = ""
                        r.Item(Campos_Aux(I + 1)) = Replace(r.Item(Campos_Aux(I + 1)), vbCrLf, " ")
                        If r.Item(Campos_Aux(I + 1)) Is System.DBNull.Value Then r.Item(Campos_Aux(I + 1)) = ""
                        r.Item(Campos_Aux(I + 1)) = Replace(r.Item(Campos_Aux(I + 1)), vbLf, " ")
                        If r.Item(Campos_Aux(I + 1)) Is System.DBNull.Value Then r.Item(Campos_Aux(I + 1)) = ""
                        r.Item(Campos_Aux(I + 1)) = Replace(r.Item(Campos_Aux(I + 1)), Chr(34), Chr(39))
                        If r.Item(Campos_Aux(I + 1)) Is System.DBNull.Value Then r.Item(Campos_Aux(I + 1)) = ""
                        Lin = Lin & Chr(39) & Cadena(r.Item(Campos_Aux(I + 1))) & Chr(39) & vbTab
                    Else
                        ' Non-string values are appended using the default text conversion,
                        ' without quotes.
                        Lin = Lin & r.Item(Campos_Aux(I + 1)) & vbTab
                    End If
                Else
                    If r.Table.Columns.Item(I).DataType.ToString = "System.String" Then
                        If r.Item(I) Is System.DBNull.Value Then r.Item(I) = ""
                        r.Item(I) = Replace(r.Item(I), vbCr, " ")
                        If r.Item(I) Is System.DBNull.Value Then r.Item(I) = ""
                        r.Item(I) = Replace(r.Item(I), vbCrLf, " ")
                        If r.Item(I) Is System.DBNull.Value Then r.Item(I) = ""
                        r.Item(I) = Replace(r.Item(I), vbLf, " ")
                        If r.Item(I) Is System.DBNull.Value Then r.Item(I) = ""
                        r.Item(I) = Replace(r.Item(I), Chr(34), Chr(39))
                        If r.Item(I) Is System.DBNull.Value Then r.Item(I) = ""
                        Lin = Lin & Chr(39) & Cadena(r.Item(I)) & Chr(39) & vbTab
                    Else
                        Lin = Lin & r.Item(I) & vbTab
                    End If
                End If
            Next
            PrintLine(1, Lin)
        Next
        Finally
            FileClose(1)
        End Try
        ' Only when Abrir_Fic is "S" is the user asked, and the file is then opened through
        ' Abre_Fichero with "EXCEL".
        If Abrir_Fic = "S" Then
            If MsgBoxResult.Yes = MsgBox("El fichero " & Fichero & " con formato separación por tabulaciones ha sido generado" & vbCr & "¿Desea abrirlo con Microsoft Excel?", MsgBoxStyle.YesNo) Then
                Call Abre_Fichero(Fichero, "EXCEL")
            End If
        End If
    End Sub

End Module
