Imports System.Management
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Search
Imports MailKit.Security
Imports MimeKit
Imports Microsoft.PointOfService
Imports Microsoft.Reporting.WinForms
Imports System.Net.Mime.MediaTypeNames
Imports System.Text.Encoding

Partial Module Comun_Publico

    ''' <summary>
    ''' Checks and stamps the documents a listing is about to print, and returns whether printing
    ''' may go ahead. The first pass runs only against SQL Server with a non-empty Condiciones: it
    ''' finds the document keys and warns about zero-total lines or documents locked in BLQ. Later
    ''' blocks handle quotes, orders, delivery notes and invoices: each refuses documents being
    ''' sent, asks before reprinting, and stamps IMFEC, IMHOR and IMUSU on first printing. Tablas is
    ''' ByRef, so the join list built here reaches the caller. With an empty Condiciones, nothing is
    ''' checked and the result is True.
    ''' </summary>
    Public Function Previa_Documentos_Impresion(ByRef Tablas As String, ByVal Condiciones As String, ByVal Path_Listado As String) As Boolean
        Dim Imprimir_Imagenes As Boolean = False
        Dim Listado_Impreso As Boolean = True
        If SqlServer And Len(Condiciones) > 0 Then
            ' This match is case-sensitive, unlike the later UCase checks. A path such as
            ' "C:\L\PED_15.RDL" becomes "C:\L\CPC_15.RDL", so order listings go through the CPC
            ' checks and the CPC_15 summary rule below.
            If InStr(Path_Listado, "PED_") > 0 Then
                Path_Listado = Replace(Path_Listado, "PED_", "CPC_")
            End If
            Dim Campos() As String
            Campos = Get_Campos("CRC|CPC|CAC|CFC|CRP|CPP|CAP|CFP")
            ' The loop starts at index 1. A table is handled only when Condiciones names it as
            ' "TABLE." and the upper-cased path contains "TABLE_". If several tables match, Tablas
            ' ends with the join list of the last one.
            For Campo As Short = 1 To UBound(Campos)
                If InStr(Condiciones, Campos(Campo) & ".") > 0 And InStr(UCase(Path_Listado), Campos(Campo) & "_") > 0 Then
                    ' XXX stands for the matched table's code until the Replace below. Each join
                    ' is added only when Condiciones refers to that table, so the FROM clause has
                    ' exactly the tables the filter needs.
                    Tablas = "XXX"
                    If InStr(Condiciones, "PRO.") > 0 Then Tablas = Tablas & " INNER JOIN PRO ON PROXXX = CODPRO"
                    If InStr(Condiciones, "CLI.") > 0 Then Tablas = Tablas & " INNER JOIN CLI ON CLIXXX = CODCLI"
                    If InStr(Condiciones, "AGE.") > 0 Then Tablas = Tablas & " INNER JOIN AGE ON AGEXXX = CODAGE"
                    If InStr(Condiciones, "FPA.") > 0 Then Tablas = Tablas & " INNER JOIN FPA ON FPAXXX = CODFPA"
                    If InStr(Condiciones, "DRC.") > 0 Then Tablas = Tablas & " INNER JOIN DRC ON DOCXXX = DOCDRC AND TIPXXX = TIPDRC AND NUMXXX = CDCDRC"
                    If InStr(Condiciones, "DPC.") > 0 Then Tablas = Tablas & " INNER JOIN DPC ON DOCXXX = DOCDPC AND TIPXXX = TIPDPC AND NUMXXX = CDCDPC"
                    If InStr(Condiciones, "DAC.") > 0 Then Tablas = Tablas & " INNER JOIN DAC ON DOCXXX = DOCDAC AND TIPXXX = TIPDAC AND NUMXXX = CDCDAC"
                    If InStr(Condiciones, "DFC.") > 0 Then Tablas = Tablas & " INNER JOIN DFC ON DOCXXX = DOCDFC AND TIPXXX = TIPDFC AND NUMXXX = CDCDFC"
                    If InStr(Condiciones, "DRP.") > 0 Then Tablas = Tablas & " INNER JOIN DRP ON DOCXXX = DOCDRP AND TIPXXX = TIPDRP AND NUMXXX = CDCDRP"
                    If InStr(Condiciones, "DPP.") > 0 Then Tablas = Tablas & " INNER JOIN DPP ON DOCXXX = DOCDPP AND TIPXXX = TIPDPP AND NUMXXX = CDCDPP"
                    If InStr(Condiciones, "DAP.") > 0 Then Tablas = Tablas & " INNER JOIN DAP ON DOCXXX = DOCDAP AND TIPXXX = TIPDAP AND NUMXXX = CDCDAP"
                    If InStr(Condiciones, "DFP.") > 0 Then Tablas = Tablas & " INNER JOIN DFP ON DOCXXX = DOCDFP AND TIPXXX = TIPDFP AND NUMXXX = CDCDFP"
                    ' Example: the path is "CAC_01.RPT" and Condiciones mentions "CAC." and
                    ' "CLI.". Tablas goes from "XXX INNER JOIN CLI ON CLIXXX = CODCLI" to "CAC
                    ' INNER JOIN CLI ON CLICAC = CODCLI".
                    Tablas = Replace(Tablas, "XXX", Campos(Campo))
                    ' Builds a query that returns only the DOC, TIP and NUM key columns of the
                    ' matched table. It goes through Condicion_Crystal_Sql, and Sel runs the
                    ' result.
                    Dim Condiciones_Crystal As String = Condicion_Crystal_Sql(Replace("SELECT DOCXXX, TIPXXX, NUMXXX FROM " & Tablas & " WHERE " & Condiciones, "XXX", Campos(Campo)))
                    Dim Datos1 As DataSet = Sel(Condiciones_Crystal)
                    ' Every returned document is checked, without stopping at the first problem,
                    ' so the user is warned about each offending document.
                    For Each dr As DataRow In Datos1.Tables(0).Rows
                        ' With IMPDOC0 = "N", a delivery note fails when a line has total 0 and is
                        ' not an exempt line. Exempt lines are a 100% discount, code '-', text
                        ' ENVASE or OFERTA, or a code found in ENVA.
                        If Par("IMPDOC0") = "N" And Campos(Campo) = "CAC" Then
                            'NO CONTROLAMOS LAS CANTIDADES 0 
                            Dim Condiciones_SQL_Linea As String = "SELECT CODDAC FROM DAC LEFT OUTER JOIN ENVA ON CODDAC = CODENVA WHERE DOCDAC = '" & dr("DOC" & Campos(Campo)) & "' AND TIPDAC = '" & dr("TIP" & Campos(Campo)) & "' AND CDCDAC = '" & dr("NUM" & Campos(Campo)) & "' AND TOTDAC = 0 AND DT1DAC <> 100 AND CODDAC <> '-' AND ISNULL(TEXDAC,'') NOT IN ('ENVASE','OFERTA') AND CODENVA IS NULL"
                            Dim Datos2 As DataSet = Sel(Condiciones_SQL_Linea)
                            If Datos2.Tables(0).Rows.Count > 0 Then
                                ' Under Ejecutando_Tarea the message is skipped, but the listing
                                ' is still marked as not printable.
                                If Not Ejecutando_Tarea Then MsgBox("ADVERTENCIA: El documento " & dr("NUM" & Campos(Campo)) & " tiene líneas con total 0" & vbCr & vbCr & "               *** El listado no se puede imprimir ***", MsgBoxStyle.Exclamation, "IMPRESIÓN DE DOCUMENTOS")
                                Listado_Impreso = False
                            End If
                        End If
                        ' This is the same zero-total rule as above, applied to invoice lines in
                        ' DFC.
                        If Par("IMPDOC0") = "N" And Campos(Campo) = "CFC" Then
                            Dim Condiciones_SQL_Linea As String = "SELECT CODDFC FROM DFC LEFT OUTER JOIN ENVA ON CODDFC = CODENVA WHERE DOCDFC = '" & dr("DOC" & Campos(Campo)) & "' AND TIPDFC = '" & dr("TIP" & Campos(Campo)) & "' AND CDCDFC = '" & dr("NUM" & Campos(Campo)) & "' AND TOTDFC = 0 AND DT1DFC <> 100 AND CODDFC <> '-' AND ISNULL(TEXDFC,'') NOT IN ('ENVASE','OFERTA') AND CODENVA IS NULL"
                            Dim Datos2 As DataSet = Sel(Condiciones_SQL_Linea)
                            If Datos2.Tables(0).Rows.Count > 0 Then
                                If Not Ejecutando_Tarea Then MsgBox("ADVERTENCIA: El documento " & dr("NUM" & Campos(Campo)) & " tiene líneas con total 0" & vbCr & vbCr & "               *** El listado no se puede imprimir ***", MsgBoxStyle.Exclamation, "IMPRESIÓN DE DOCUMENTOS")
                                Listado_Impreso = False
                            End If
                        End If
                        ' A row in BLQ with the same DOC, TIP and NUM means another user is
                        ' editing the document. USUBLQ gives that user's name for the warning.
                        Dim Condiciones_SQL_Documento As String = "SELECT * FROM BLQ WHERE DOCBLQ = '" & dr("DOC" & Campos(Campo)) & "' AND TIPBLQ = '" & dr("TIP" & Campos(Campo)) & "' AND NUMBLQ = '" & dr("NUM" & Campos(Campo)) & "'"
                        Dim Datos3 As DataSet = Sel(Condiciones_SQL_Documento)
                        If Datos3.Tables(0).Rows.Count > 0 Then
                            ' For the CPC_15 summary this is only a warning. For any other
                            ' listing, the lock blocks printing.
                            If InStr(Path_Listado, "CPC_15") > 0 Then
                                If Not Ejecutando_Tarea Then MsgBox("ADVERTENCIA: El documento " & Datos3.Tables(0).Rows(0)("NUMBLQ") & " está siendo editado por el usuario " & Datos3.Tables(0).Rows(0)("USUBLQ") & vbCr & vbCr & "               *** El listado puede que no se imprima correctamente ***", MsgBoxStyle.Exclamation, "IMPRESIÓN DE RESUMEN DE PEDIDOS")
                            Else
                                If Not Ejecutando_Tarea Then MsgBox("ADVERTENCIA: El documento " & Datos3.Tables(0).Rows(0)("NUMBLQ") & " está siendo editado por el usuario " & Datos3.Tables(0).Rows(0)("USUBLQ") & vbCr & vbCr & "               *** El listado no se imprimiría correctamente ***", MsgBoxStyle.Exclamation, "IMPRESIÓN DE DOCUMENTOS")
                                Listado_Impreso = False
                            End If
                        End If
                    Next
                End If
            Next
        End If
        ' The quote block does not test Listado_Impreso, so warnings from the first pass do not
        ' stop this marking. Its messages are also shown under Ejecutando_Tarea.
        If Len(Condiciones) > 0 And InStr(Condiciones, "CRC.") > 0 And InStr(UCase(Path_Listado), "CRC_") > 0 Then
            If InStr(UCase(Path_Listado), "CRC_15") > 0 Then
                MsgBox("AVISO: No se marcarán los presupuestos como IMPRESOS por ser " & Path_Listado & " un resumen de presupuestos")
            Else
                Dim Condiciones_Crystal As String = Condicion_Crystal_Sql(Condiciones)
                ' When no join list was built or passed in, the quote header table is queried
                ' alone.
                If Tablas = "" Then Tablas = "CRC"
                Dim Datos1 As DataSet
                ' A quote whose TE2CRC contains ENVIANDO aborts the whole call with False. This
                ' happens before anything is marked.
                Dim SQL As String = "SELECT COUNT(*) FROM " & Tablas & " WHERE TE2CRC LIKE '%ENVIANDO%' AND " & Condiciones_Crystal
                Datos1 = Sel(SQL)
                If Datos1.Tables(0).Rows(0)(0) <> 0 Then
                    MsgBox("*** AVISO IMPORTANTE ***: ALGUNO/S DE LOS PRESUPUESTOS ESTÁN SIENDO ENVIADOS EN ESTE MOMENTO TE2CRC = ENVIANDO", MsgBoxStyle.Critical)
                    Return (False)
                End If
                Condiciones_Crystal = Condicion_Crystal_Sql(Condiciones)
                SQL = "SELECT COUNT(*) FROM " & Tablas & " WHERE IMSONCRC = 'S' AND " & Condiciones_Crystal
                Datos1 = Sel(SQL)
                If Datos1.Tables(0).Rows(0)(0) <> 0 Then
                    ' The reprint confirmation is skipped for some Empresa settings and for users
                    ' whose name starts with "TAREAS". Any answer other than Yes returns False.
                    If Not Empresa("DORVARIX") And Not Empresa("DORVANO") And Not Empresa("ECONOMATO") Then
                        If Not Mid(Glo_Usu, 1, 6) = "TAREAS" Then
                            If MsgBoxResult.Yes <> MsgBox("AVISO: Algún presupuesto de los que está listando ya había sido impreso. Pinche en No para cancelar la impresión.", MsgBoxStyle.YesNo) Then
                                Return (False)
                            End If
                        End If
                    End If
                End If
                '** PONE FECHA DE IMPRESIÓN Y LA HORA EN EL DOCUMENTO**
                Dim Row As DataRow
                ' DISTINCT collapses the repeated header rows that the detail joins can produce,
                ' so each quote is updated once.
                Datos1 = Sel("SELECT DISTINCT DOCCRC,TIPCRC,NUMCRC,ESTCRC,IMSONCRC FROM " & Tablas & " WHERE " & Condiciones_Crystal)
                For Each Row In Datos1.Tables(0).Rows
                    ' Only quotes not already flagged in IMSONCRC get the date, time and user. The
                    ' stamp from an earlier printing is therefore kept.
                    If Cadena(Row("IMSONCRC")) <> "S" Then
                        Datos.Sql("UPDATE CRC SET IMFECCRC = '" & Dato_Especial("!HOY") & "', IMHORCRC = " & Dato_Especial("!HORASQL") & ", IMUSUCRC = '" & Glo_Usu & "' WHERE DOCCRC = '" & Row("DOCCRC") & "' AND TIPCRC = '" & Row("TIPCRC") & "' AND NUMCRC = " & Row("NUMCRC"))
                    End If
                Next
            End If
        End If
        ' The order block mirrors the quote block and, like it, ignores Listado_Impreso. It adds
        ' optional logging and lot assignment.
        If Len(Condiciones) > 0 And InStr(Condiciones, "CPC.") > 0 And InStr(UCase(Path_Listado), "CPC_") > 0 Then
            If InStr(UCase(Path_Listado), "CPC_15") > 0 Then
                MsgBox("AVISO: No se marcarán los pedidos como IMPRESOS por ser " & Path_Listado & " un resumen de pedidos")
            Else
                Dim Condiciones_Crystal As String = Condicion_Crystal_Sql(Condiciones)
                If Tablas = "" Then Tablas = "CPC"
                Dim Datos1 As DataSet
                Dim SQL As String = "SELECT COUNT(*) FROM " & Tablas & " WHERE TE2CPC LIKE '%ENVIANDO%' AND " & Condiciones_Crystal
                Datos1 = Sel(SQL)
                If Datos1.Tables(0).Rows(0)(0) <> 0 Then
                    MsgBox("*** AVISO IMPORTANTE ***: ALGUNO/S DE LOS PEDIDOS ESTÁN SIENDO ENVIADOS EN ESTE MOMENTO TE2CPC = ENVIANDO", MsgBoxStyle.Critical)
                    Return (False)
                End If
                Condiciones_Crystal = Condicion_Crystal_Sql(Condiciones)
                Datos1 = Sel("SELECT COUNT(*) FROM " & Tablas & " WHERE IMSONCPC = 'S' AND " & Condiciones_Crystal)
                If Datos1.Tables(0).Rows(0)(0) <> 0 Then
                    If Not Empresa("DORVARIX") And Not Empresa("DORVANO") Then
                        If Not Mid(Glo_Usu, 1, 6) = "TAREAS" Then
                            If MsgBoxResult.Yes <> MsgBox("AVISO: Algún pedido de los que está listando ya había sido impreso. Pinche en No para cancelar la impresión.", MsgBoxStyle.YesNo) Then
                                Return (False)
                            End If
                        End If
                    End If
                End If

                Datos1 = Sel("SELECT DISTINCT DOCCPC,TIPCPC,NUMCPC,ESTCPC,IMSONCPC FROM " & Tablas & " WHERE " & Condiciones_Crystal)
                Dim Row As DataRow
                ' With CTRIMPCPC = "S", Controla_Braletro is called once per order. The text holds
                ' the user and the DOC-TIP-NUM key, followed by the tag "IMPRIME CPC".
                If Par("CTRIMPCPC") = "S" Then
                    For Each Row In Datos1.Tables(0).Rows
                        Controla_Braletro(Glo_Usu & " IMPRESIÓN PED.CLI. " & Row("DOCCPC") & "-" & Row("TIPCPC") & "-" & Row("NUMCPC"), "IMPRIME CPC")
                    Next
                End If
                For Each Row In Datos1.Tables(0).Rows
                    If Cadena(Row("IMSONCPC")) <> "S" Then
                        Datos.Sql("UPDATE CPC SET IMFECCPC = '" & Dato_Especial("!HOY") & "', IMHORCPC = " & Dato_Especial("!HORASQL") & ", IMUSUCPC = '" & Glo_Usu & "' WHERE DOCCPC = '" & Row("DOCCPC") & "' AND TIPCPC = '" & Row("TIPCPC") & "' AND NUMCPC = " & Row("NUMCPC"))
                    End If
                    ' Lots are assigned for every listed order whose state is not "X". This
                    ' includes orders already flagged as printed.
                    If Cadena(Row("ESTCPC")) <> "X" AndAlso Par("LOTCPCLIS") = "S" Then
                        'Controlaremos los lotes
                        Call Asigna_Lotes_Dpc(Row("DOCCPC"), Row("TIPCPC"), Row("NUMCPC"))
                    End If
                Next
            End If
        End If
        ' Delivery notes are checked and stamped only if no first-pass check cleared
        ' Listado_Impreso.
        If Listado_Impreso = True And Len(Condiciones) > 0 And InStr(Condiciones, "CAC.") > 0 And InStr(UCase(Path_Listado), "CAC_") > 0 Then
            ' A path containing CAC_XXX is treated as a summary, so nothing is stamped.
            If InStr(UCase(Path_Listado), "CAC_XXX") > 0 Then
                MsgBox("AVISO: No se marcarán los albaranes como IMPRESOS por ser " & Path_Listado & " un resumen de albaranes")
            Else
                Dim Condiciones_Crystal As String = Condicion_Crystal_Sql(Condiciones)
                If Tablas = "" Then Tablas = "CAC"
                Dim Datos1 As DataSet
                ' Documents of type TIC are left out of the already-printed count, so they never
                ' trigger the reprint question.
                Dim SQL As String = "SELECT COUNT(*) FROM " & Tablas & " WHERE DOCCAC <> 'TIC' AND IMSONCAC = 'S' AND " & Condiciones_Crystal
                Datos1 = Sel(SQL)
                If Datos1.Tables(0).Rows(0)(0) <> 0 Then
                    ' The question is also skipped when Glo_Tpv or Glo_Automatico is set.
                    If Not Empresa("IXBERIX") And Not Empresa("DORVANO") And Not Glo_Tpv And Not Empresa("BELDERIX") AndAlso Not Glo_Automatico Then
                        If Not Mid(Glo_Usu, 1, 6) = "TAREAS" Then
                            If MsgBoxResult.Yes <> MsgBox("AVISO: Algún albarán de los que está listando ya había sido impreso. Pinche en No para cancelar la impresión.", MsgBoxStyle.YesNo) Then
                                Return (False)
                            End If
                        End If
                    End If
                End If

                Datos1 = Sel("SELECT DISTINCT DOCCAC,TIPCAC,NUMCAC,ESTCAC,IMSONCAC FROM " & Tablas & " WHERE " & Condiciones_Crystal)
                Dim Row As DataRow
                If Par("CTRIMPCAC") = "S" Then
                    For Each Row In Datos1.Tables(0).Rows
                        Controla_Braletro(Glo_Usu & " IMPRESIÓN ALB.CLI. " & Row("DOCCAC") & "-" & Row("TIPCAC") & "-" & Row("NUMCAC"), "IMPRIME CAC")
                    Next
                End If
                ' Poner_Marca is cleared for the listed users under the matching Empresa settings.
                ' Their printing then leaves the delivery notes unstamped.
                Dim Poner_Marca As Boolean = True
                If Empresa("BELDERIX") And (Glo_Usu = "SALIZQ" Or Glo_Usu = "SALDER" Or Glo_Usu = "SALTRE") Then Poner_Marca = False
                If Empresa("DALLERO") And (Glo_Usu = "401" Or Glo_Usu = "402") Then Poner_Marca = False
                For Each Row In Datos1.Tables(0).Rows
                    'SI ES UN RESUMEN YO NO MARCO LOS ALBARANES COMO IMPRESOS
                    If Poner_Marca AndAlso Cadena(Row("IMSONCAC")) <> "S" AndAlso Not (InStr(UCase(Path_Listado), "CAC_XXX") > 0 Or InStr(UCase(Path_Listado), "CAC_510") > 0) Then
                        Datos.Sql("UPDATE CAC SET IMFECCAC = '" & Dato_Especial("!HOY") & "', IMHORCAC = " & Dato_Especial("!HORASQL") & ", IMUSUCAC = '" & Glo_Usu & "' WHERE DOCCAC = '" & Row("DOCCAC") & "' AND TIPCAC = '" & Row("TIPCAC") & "' AND NUMCAC = " & Row("NUMCAC"))
                    End If
                Next
            End If
        End If
        ' Invoices, like delivery notes, require that Listado_Impreso is still True.
        If Listado_Impreso = True And Len(Condiciones) > 0 And InStr(Condiciones, "CFC.") > 0 And InStr(UCase(Path_Listado), "CFC_") > 0 Then
            If InStr(UCase(Path_Listado), "CFC_XXX") > 0 Then
                MsgBox("AVISO: No se marcarán las facturas como IMPRESAS por ser " & Path_Listado & " un resumen de facturas")
            Else
                Dim Condiciones_Crystal As String = Condicion_Crystal_Sql(Condiciones)
                'HAY EMPRESAS QUE NO SE QUIEREN AVISOS DE IMPRESION DE FACTURAS
                Condiciones_Crystal = Replace(Condiciones_Crystal, "CLI.IMPFACCLI <> 'N'", " CLICFC NOT IN (SELECT CODCLI FROM CLI WHERE IMPFACCLI = 'N')")

                If Tablas = "" Then Tablas = "CFC"
                Dim Datos1 As DataSet
                Dim SQL As String = "SELECT COUNT(*) FROM " & Tablas & " WHERE IMSONCFC = 'S' AND " & Condiciones_Crystal
                Datos1 = Sel(SQL)
                If Datos1.Tables(0).Rows(0)(0) <> 0 Then
                    ' Setting AVICFCIMP to "N" turns off the reprint question for invoices. This
                    ' check depends on no user or Empresa condition.
                    If Par("AVICFCIMP") <> "N" Then
                        If MsgBoxResult.Yes <> MsgBox("AVISO: Alguna factura de las que está listando ya había sido impresa. Pinche en No para cancelar la impresión.", MsgBoxStyle.YesNo) Then
                            Return (False)
                        End If
                    End If
                End If

                Datos1 = Sel("SELECT DISTINCT DOCCFC,TIPCFC,NUMCFC,ESTCFC,IMSONCFC FROM " & Tablas & " WHERE " & Condiciones_Crystal)
                Dim Row As DataRow
                ' Per-invoice logging works like the order and delivery note logging, but is
                ' switched by CTRIMPCFC.
                If Par("CTRIMPCFC") = "S" Then
                    For Each Row In Datos1.Tables(0).Rows
                        Controla_Braletro(Glo_Usu & " IMPRESIÓN FAC.CLI. " & Row("DOCCFC") & "-" & Row("TIPCFC") & "-" & Row("NUMCFC"), "IMPRIME CFC")
                    Next
                End If
                For Each Row In Datos1.Tables(0).Rows
                    If Cadena(Row("IMSONCFC")) <> "S" Then
                        Datos.Sql("UPDATE CFC SET IMFECCFC = '" & Dato_Especial("!HOY") & "', IMHORCFC = " & Dato_Especial("!HORASQL") & ", IMUSUCFC = '" & Glo_Usu & "' WHERE DOCCFC = '" & Row("DOCCFC") & "' AND TIPCFC = '" & Row("TIPCFC") & "' AND NUMCFC = " & Row("NUMCFC"))
                    End If
                Next
            End If
        End If
        ' The image listing is considered only for this Empresa setting and when Imprimir_Imagenes
        ' is True.
        If Empresa("CALLANEX") And Imprimir_Imagenes Then
            If Len(Condiciones) > 0 And InStr(Condiciones, "CAC.") > 0 And InStr(UCase(Path_Listado), "CAC_") > 0 And InStr(UCase(Path_Listado), "CAC_IMA") = 0 Then
                'Comprobaremos si tiene imágenes los artículos
                Dim Condiciones_Crystal As String = Condicion_Crystal_Sql(Condiciones)
                ' The "CAC." prefixes are removed so the filter applies to the columns of
                ' VI_CAC_DAC.
                Condiciones_Crystal = Replace(Condiciones_Crystal, "CAC.", "")
                Dim SQL As String = "SELECT ISNULL(COUNT(*),0) FROM VI_CAC_DAC INNER JOIN ART ON CODDAC = CODART WHERE ISNART = 'S' AND " & Condiciones_Crystal
                Dim Datos1 As DataSet = Sel(SQL)
                ' CAC_IMA.RPT is printed with the same conditions when at least one article on the
                ' selected notes has ISNART = 'S'.
                If Valor(Datos1.Tables(0).Rows(0)(0)) > 0 Then
                    Imprime("CAC_IMA.RPT", Condiciones, Condiciones, "TECNICO")
                End If
            End If
        End If
        ' The result is True unless a first-pass check failed. An abort or a declined confirmation
        ' returns False earlier.
        Return (Listado_Impreso)
    End Function

End Module
