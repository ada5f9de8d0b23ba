Imports System.Data.Odbc
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
'Imports System.Text.Encoding
Imports System.Drawing.Imaging
Imports System.Data.Common
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Net.Http
Imports Microsoft.PointOfService
Imports Gma.QrCodeNet.Encoding

Partial Module Dibal

#Region "DibalPC"

    Private Const MiTimeOut As Integer = 500 'ms

    ''' <summary>
    ''' Looks up an article code read from the scale in ART. Val strips the scale's leading zeros,
    ''' and the loop then tries the bare code and then up to five added zeros until a row matches.
    ''' For example, "000083" is tried as "83", "083", "0083" and so on up to "0000083". TipoReg is
    ''' not used. Campos_Art is placed as is into the SELECT list.
    ''' </summary>
    Public Function Lee_Art_Dibal(TipoReg As String, Codigo As String, Campos_Art As String) As DataSet
        Dim w_Codigo As String
        Dim w_i As Int16
        Dim dss As DataSet = Nothing

        'La balanza añade 0 a la izquierda hasta 6, si el código original tenía más de 6, el código por la izquierda aparece compunesto de ceros
        For w_i = 0 To 5
            ' Val turns the text into a number, so the zeros are dropped; a non-numeric code
            ' becomes 0 and the search then runs over "0", "00", and so on.
            w_Codigo = Val(Codigo)
            For z As Int16 = 1 To w_i
                w_Codigo = "0" + w_Codigo
            Next
            ' Each try is its own query against CODART. The code is compared as a string, so "83"
            ' and "083" are different keys.
            dss = Datos.Sel("SELECT " + Campos_Art + " FROM ART WHERE CODART = '" + w_Codigo + "'", "", "", False, False, "", "", False)
            ' Stops at the first try that returns rows. If none match, dss holds the empty result
            ' of the last try, the one with five zeros, never Nothing.
            If dss.Tables(0).Rows.Count <> 0 Then
                Exit For
            End If
        Next w_i

        Return dss

    End Function

    ''' <summary>
    ''' Mid is 1-based: this takes characters 8 and 9 of the line. Mostrador_Balanza_Dibal_KL reads
    ''' the same position with four characters.
    ''' </summary>
    Public Function Mostrador_Dibal_KL(TipoReg As String, Linea As String) As String
        Return Mid(Linea, 8, 2)
    End Function

    Public Function Mostrador_Balanza_Dibal_KL(TipoReg As String, Linea As String) As String
        Return Mid(Linea, 8, 4)
    End Function

    ''' <summary>
    ''' Returns the fourth character of the date that Fecha_Dibal_KL gives, after Formato applies
    ''' the mask "yyyymmdd". For type "78" that date is today's date, not one taken from the line.
    ''' </summary>
    Public Function Año_Ticket_Dibal_KL(TipoReg As String, Linea As String) As String
        '		F120  	DIBAL SAT 8500
        '              Ternerita                             000083172     Cl.                                   07000000000000000044
        '              MAN.RAB.DEL.COC.HOR.ICEBERG 1,5      0000830000000000.86    Cms.                                35000000000000000007
        '              0000B0+0n  00789270000000002.00ZUM PV        GR0000                        0000000000000000000000000252

        Return Mid(Formato(Fecha_Dibal_KL(TipoReg, Linea), "yyyymmdd", 0), 4, 1)
        ' tickets		                         YY
    End Function

    ''' <summary>
    ''' Appends a field that starts at character 8 to the formatted date. Type "78" takes four
    ''' characters, the same as Mostrador_Balanza_Dibal_KL; other types take five.
    ''' </summary>
    Public Function Fecha_Ticket_Dibal_KL(TipoReg As String, Linea As String) As String
        '		F120  	DIBAL SAT 8500
        '              Ternerita                             000083172     Cl.                                   07000000000000000044
        '              MAN.RAB.DEL.COC.HOR.ICEBERG 1,5      0000830000000000.86    Cms.                                35000000000000000007
        '              0000B0+0n  00789270000000002.00ZUM PV        GR0000                        0000000000000000000000000252

        If TipoReg = "78" Then
            Return Formato(Fecha_Dibal_KL(TipoReg, Linea), "yyyymmdd", 0) + Mid(Linea, 8, 4)
            ' tickets		                         YYMMDDMMMM
        Else
            Return Formato(Fecha_Dibal_KL(TipoReg, Linea), "yyyymmdd", 0) + Mid(Linea, 8, 5)
            ' tickets		                         YYMMDDMMMMM
        End If
    End Function

    ''' <summary>
    ''' Builds a per-day key from characters 5 to 8 of the formatted date and three characters of
    ''' the line. Type "78" reads them from position 9, and other types from position 10, which is
    ''' the tail of the field Fecha_Ticket_Dibal_KL uses.
    ''' </summary>
    Public Function Numero_Ticket_PorDia_Dibal_KL(TipoReg As String, Linea As String) As String

        If TipoReg = "78" Then
            '		F120  	DIBAL SAT 8500
            '              Ternerita                             000083172     Cl.                                   07000000000000000044
            Return Mid(Formato(Fecha_Dibal_KL(TipoReg, Linea), "yyyymmdd", 0), 5, 4) + Mid(Linea, 9, 3)
            ' tickets		                         YY
        Else
            '              MAN.RAB.DEL.COC.HOR.ICEBERG 1,5      0000830000000000.86    Cms.                                35000000000000000007
            Return Mid(Formato(Fecha_Dibal_KL(TipoReg, Linea), "yyyymmdd", 0), 5, 4) + Mid(Linea, 10, 3)
            ' tickets		                         YY
        End If
    End Function

    ''' <summary>
    ''' The employee is a five-character field, at column 20 for type "78" lines and at column 32
    ''' for all other types.
    ''' </summary>
    Public Function Empleado_Dibal_KL(TipoReg As String, Linea As String) As String
        '              Ternerita                             000083172     Cl.                                   07000000000000000044
        '              MAN.RAB.DEL.COC.HOR.ICEBERG 1,5      0000830000000000.86    Cms.                                35000000000000000007
        If TipoReg = "78" Then
            Return Mid(Linea, 20, 5)
            'Punto de Venta 050019303151979V
        Else
            Return Mid(Linea, 32, 5)
        End If
    End Function

    ''' <summary>
    ''' Type "78" lines carry no client. They always report 9998, which becomes the string "9998"
    ''' through the String return type. Other types read five characters from column 13.
    ''' </summary>
    Public Function Cliente_Dibal_KL(TipoReg As String, Linea As String) As String
        '"Código de Punto de Venta F120  	DIBAL SAT 8500
        '"Ternerita                             000083172     Cl.                                 
        '="MAN.RAB.DEL.COC.HOR.ICEBERG 1,5      0000830000000000.86    Cms.                                
        'Punto de Venta"	"50019303151979V"
        '	"0000830000000000.23001Cliente Devol RA140123255P"

        If TipoReg = "78" Then
            Return 9998
        Else
            Return Mid(Linea, 13, 5)
        End If
    End Function

    ''' <summary>
    ''' Type "78" lines take the current date from Dato_Especial("!HOY"). Other types join three
    ''' two-character fields from columns 125 to 130 with slashes, adding "20" before the last one.
    ''' For example, "050324" gives "05/03/2024".
    ''' </summary>
    Public Function Fecha_Dibal_KL(TipoReg As String, Linea As String) As String
        '		F120  	DIBAL SAT 8500
        '              Ternerita                             000083172     Cl.                                   07000000000000000044
        '              MAN.RAB.DEL.COC.HOR.ICEBERG 1,5      0000830000000000.86    Cms.                                35000000000000000007
        '              0000B0+0n  00789270000000002.00ZUM PV        GR0000                        0000000000000000000000000252

        If TipoReg = "78" Then
            Return Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
        Else
            Return Mid(Linea, 125, 2) + "/" + Mid(Linea, 127, 2) + "/20" + Mid(Linea, 129, 2)
        End If
    End Function

    ''' <summary>
    ''' Type "78" lines use the current time. Other types read four digits at column 121 and divide
    ''' them by 100, so "0915" gives 9.15. A non-numeric field makes the implicit conversion to
    ''' Double throw.
    ''' </summary>
    Public Function Hora_Dibal_KL(TipoReg As String, Linea As String) As Double
        Dim w_Hora_hhmm As Double

        If TipoReg = "78" Then
            Return Hora()
        Else
            ' tickets		                         HOR 9105
            w_Hora_hhmm = Mid(Linea, 121, 4)
            Return w_Hora_hhmm / 100
        End If
    End Function

    ''' <summary>
    ''' Only a "0" at column 37 means the line is not cancelled. Any other character, a blank, or a
    ''' line shorter than 37 characters (where Mid returns "") counts as cancelled.
    ''' </summary>
    Public Function Cancelado_Dibal_KL(TipoReg As String, Linea As String) As Boolean
        'Linea   	F120  	DIBAL SAT 8500
        'Ternerita                             000083172     Cl.                                   07000000000000000044

        If Mid(Linea, 37, 1) = "0" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Attached to the scale's DirectIOEvent in DibalPc_Conectar; the events it receives are
    ''' ignored.
    ''' </summary>
    Public Sub posScale_OnDirectIOEvent(sender As Object, e As DirectIOEventArgs)

    End Sub

    ''' <summary>
    ''' Attached to StatusUpdateEvent of the printer devices opened in DibalPc_Conectar.
    ''' </summary>
    Public Sub StatusUpdateEventHandler(ByVal sender As Object, ByVal e As StatusUpdateEventArgs)
        ' Handle the StatusUpdate event. 
        ' The e argument's Status property indicates the change in status. 

    End Sub

    ''' <summary>
    ''' Imports families (FAM) and articles (ART) from a linked source through OPENQUERY, then runs
    ''' Comprobacion. Each of the three reads aborts the import if it fails. Families are written
    ''' only when they are new; every article row is passed to Datos.Graba.
    ''' </summary>
    Public Sub Migracion_DibalMysql(Optional DibalODBCLlamada As String = "")
        Dim dss As DataSet
        Dim drow As DataRow
        Dim dnew As DataRow
        Dim w_C As String

        Dim DibalODBC As String

        ' An empty argument means an interactive run. It triggers the prompt here and the closing
        ' message at the end.
        If DibalODBCLlamada = "" Then
            ' The text the user enters is placed unquoted into OPENQUERY as the source name;
            ' cancelling the prompt returns an empty string.
            DibalODBC = InputBox("Indique la conexión ODBC", , "DIBALMYSQL o EMPRESADFS")
        Else
            DibalODBC = DibalODBCLlamada
        End If

        '------------------------------
        'FAMILIAS
        '------------------------------
        dss = Datos.Sel("SELECT idseccion, nombreseccion FROM OPENQUERY(" + DibalODBC + ", 'SELECT *" _
                        + " from dat_seccion where idseccion > 0 ')", "", "", False, False, "", "", False)

        ' A DataSet with no tables is taken as a failed read. The MsgBox is suppressed when
        ' Ejecutando_Tarea is set, and leaving here means no articles are imported.
        If dss.Tables.Count = 0 Then
            If Not Ejecutando_Tarea Then
                MsgBox("Error al acceder a datos de balanzas (famílias)", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            End If
            Exit Sub
        End If

        For Each drow In dss.Tables(0).Rows
            dnew = Datos.New_row("FAM")
            dnew.Item("CODFAM") = drow.Item("idseccion")
            ' Families that already exist keep their current name; only new codes are inserted.
            If Datos.Existe_Fam(dnew.Item("CODFAM")) Then
                ' Jumping to Sig_Fam skips the rest of the loop body for this row.
                GoTo Sig_Fam
            End If
            dnew.Item("NOMFAM") = drow.Item("nombreseccion")
            Version7.QuitarNulos(dnew, True, False, "")
            Datos.Graba("FAM", dnew, "", "", False, "", "", "", "", "")
Sig_Fam:
        Next

        '------------------------------
        'ARTICulos
        '------------------------------


        'idarticulo,  descripcion,  idtipo,  idseccion,  idiva, precioconiva

        'kouart Tipo de artículo(k:kilos, u:unidades, p:packs)	character varying(1)	Sí	
        'ean Código de barras del artículo
        '  famart Código de familia	character(10)	Sí	
        '4itaiva Porcentaje/tipo del tipo de IVA que utiliza el artículo	character(1)	Sí	
        'pv1art Precio del artículo sin iva

        dss = Datos.Sel("SELECT idarticulo, descripcion, idtipo, idseccion, idiva, precioconiva FROM OPENQUERY(" + DibalODBC + ", 'SELECT *" _
                        + " from dat_articulo where idarticulo > 0 ')", "", "", False, False, "", "", False)

        If dss.Tables.Count = 0 Then
            If Not Ejecutando_Tarea Then
                MsgBox("Error al acceder a datos de balanzas (artículos)", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            End If
            Exit Sub
        End If

        For Each drow In dss.Tables(0).Rows
            dnew = Datos.New_row("ART")

            ' The code is formatted with the mask "000000" and length 6. Lee_Art_Dibal later
            ' searches this column with zero-padded variants of a scale code.
            dnew.Item("CODART") = formato(drow.Item("idarticulo"), "000000", 6)
            dnew.Item("DESART") = drow.Item("descripcion")
            ' Only idtipo "1" becomes a weighed article ("K"). Every other type becomes "U".
            If drow.Item("idtipo") = "1" Then
                dnew.Item("KOUART") = "K"
            Else
                dnew.Item("KOUART") = "U"
            End If
            dnew.Item("FAMART") = drow.Item("idseccion")
            ' A null or empty section falls back to family 1.
            If Nada(dnew.Item("FAMART"), True) Then
                dnew.Item("FAMART") = 1
            End If
            w_C = Cadena(drow.Item("idiva"))
            ' This is a string comparison: "2" passes, while "5" or an empty value falls back to
            ' rate code "1".
            If w_C >= "1" And w_C <= "4" Then
                dnew.Item("IVAART") = w_C
            Else
                dnew.Item("IVAART") = "1"
            End If
            ' The source price already includes VAT and is stored unchanged in PV1ART.
            dnew.Item("PV1ART") = drow.Item("precioconiva")

            ' GLOART follows the LOT parameter for every imported article, not the source data.
            If Par("LOT") = "S" Then
                dnew.Item("GLOART") = "S"
            Else
                dnew.Item("GLOART") = "N"
            End If

            Version7.QuitarNulos(dnew, True, False, "")
            ' Unlike families, articles are not checked for existence before Graba.
            Datos.Graba("ART", dnew, "", "", False, "", "", "", "", "")
        Next

        dss = Datos.Sel("SELECT idarticulo, cantidad, precio FROM OPENQUERY(" + DibalODBC + ", 'SELECT *" _
                        + " from dat_articulo_segmentos where idarticulo > 0 ')", "", "", False, False, "", "", False)

        ' A failure reading the quantity segments also aborts the import, before Comprobacion and
        ' the closing message.
        If dss.Tables.Count = 0 Then
            If Not Ejecutando_Tarea Then
                MsgBox("Error al acceder a datos de balanzas (artículos-cantidades)", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            End If
            Exit Sub
        End If

        For Each drow In dss.Tables(0).Rows
        Next

        ' Reached only when all three reads returned a table.
        Comprobacion("S", "N", "N", "N", "N", "N", 0)

        If DibalODBCLlamada = "" Then
            MsgBox("Proceso finalizado")
        End If

    End Sub

    ''' <summary>
    ''' Drives the Dibal OPOS devices by command code MsgBal. It returns "0" on success and on
    ''' unknown codes. On known device errors it returns a message text for the caller to show. On
    ''' any other exception it returns "", after a MsgBox. The ByRef outputs are written only by
    ''' cases 19 and 21.
    ''' </summary>
    Public Function DibalBalPC(MsgBal As Int16, Cantidad As Integer, Precio As Double, Descripcion As String, ByRef DatosDevueltos As Boolean, ByRef DevPeso As Double, ByRef DevCant As Double, ByRef DevPrecio As Double, ByRef DevTotal As Double, ByRef DevTransacc As Integer, ErrorTxt As String) As String
        Dim Resultado As String = "0"
        ' This return happens before DatosDevueltos is reset, so in development mode the caller's
        ' flag keeps its previous value.
        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then Return Resultado

        ' Reset so that only the read cases, 19 and 21, report returned data.
        DatosDevueltos = False

        Try
            Select Case MsgBal

                ' Cases 4 and 5 send the same pair of DirectIO calls. Case 4 passes Cantidad as
                ' the tare value; case 5 sends 0.
                Case 4 '-- Tara
                    DibalPc.DirectIO(140, 0, DBNull.Value)   '-- PLU
                    DibalPc.DirectIO(190, Cantidad, DBNull.Value)   '-- Tara

                Case 5 '-- Enviar cantidad
                    DibalPc.DirectIO(140, 0, DBNull.Value)   '-- PLU
                    DibalPc.DirectIO(190, 0, DBNull.Value)   '-- Tara

                Case 10 '-- Mostrar importe
                    DibalPc.DirectIO(235, 1, DBNull.Value)   '-- Import
                    ' Precio, after Valor_00, is multiplied by 1000 for UnitPrice. For example, if
                    ' Valor_00 returns 2.5, UnitPrice becomes 2500.
                    DibalPc.UnitPrice = Convert.ToDecimal((Valor_00(Precio) * 1000))
                    DibalPc.DisplayText(Descripcion)

                Case 12 '-- Mostrar Cantidad
                    DibalPc.DirectIO(235, 0, DBNull.Value)   '-- Weight
                    ' Cantidad is passed as the data of DirectIO 240, after DirectIO 235 with 0
                    ' selects the weight mode.
                    DibalPc.DirectIO(240, Cantidad, DBNull.Value)   '-- Weight
                    DibalPc.UnitPrice = Convert.ToDecimal((Valor_00(Precio) * 1000))
                    DibalPc.DisplayText(Descripcion)

                Case 21 '-- Leer vendido 
                    ' ReadWeight waits up to MiTimeOut (500 ms), and the result is divided by
                    ' 1000. For example, 1250 gives 1.25; with a SalesPrice of 5, DevPrecio is 5 /
                    ' 1.25 = 4. A zero reading leaves DevPrecio as the caller passed it.
                    DevCant = CDbl(DibalPc.ReadWeight(MiTimeOut)) / 1000
                    DevTotal = CDbl(DibalPc.SalesPrice)
                    If DevCant <> 0 Then
                        DevPrecio = DevTotal / DevCant
                    End If
                    DatosDevueltos = True


                Case 19 '-- Báscula física
                    ' The same reading as case 21, but it fills DevPeso and leaves DevCant
                    ' untouched.
                    DevPeso = CDbl(DibalPc.ReadWeight(MiTimeOut)) / 1000
                    DevTotal = CDbl(DibalPc.SalesPrice)
                    If DevPeso <> 0 Then
                        DevPrecio = DevTotal / DevPeso
                    End If
                    DatosDevueltos = True

                Case 50 '-- Reset Báscula
                    DibalPc.DirectIO(Convert.ToInt32(227), Convert.ToInt32(0), DBNull.Value)

                Case 51 '-- Zero Báscula
                    DibalPc.DirectIO(Convert.ToInt32(225), Convert.ToInt32(0), DBNull.Value)

                Case 1001 '-- Imprimir Ticket
                    ' Descripcion carries the document key. Get_Campos items 1, 2 and 3 become
                    ' DOCCAC, TIPCAC and NUMCAC: the first two have their quotes doubled, and the
                    ' third goes through Val.
                    Dim clave() = Get_Campos(Descripcion)

                    ' Returns one row per document line, with the header columns repeated on each
                    ' row, which is the shape Crea_Bmp_DibalPC fills its template from. HORA is
                    ' the current time formatted "00.00", with the comma replaced by a colon.
                    ' CAMBIO is the amount handed over minus the total. Each IIVn is base times
                    ' rate / 100, rounded to 2 decimals; for example, 100 at 21 gives 21.00.
                    Dim dss As DataSet = Datos.Sel("SELECT *, '" & Replace(formato(Hora(), "00.00", 0), ",", ":") & "' AS HORA, " _
                                    + " ENTCAC - TOTCAC AS CAMBIO, " _
                                    + " CASE KOUDAC WHEN 'K' THEN DBO.FN_FORMATO('B', PESDAC, 'S') ELSE DBO.FN_FORMATO('A', CANDAC, 'S') END AS CANTIDAD_PESO," _
                                    + " (SELECT COUNT(*) FROM DAC X WHERE X.DOCDAC = DOCCAC AND X.TIPDAC = TIPCAC AND X.CDCDAC = NUMCAC) AS LINEAS," _
                                    + " ROUND(BA1CAC * IV1CAC / 100.0, 2) AS IIV1," _
                                    + " ROUND(BA2CAC * IV2CAC / 100.0, 2) AS IIV2," _
                                    + " ROUND(BA3CAC * IV3CAC / 100.0, 2) AS IIV3" _
                    + " FROM VI_CAC_DAC" _
                    + " INNER JOIN FPA ON FPACAC = CODFPA" _
                    + " LEFT OUTER JOIN USU ON EMPCAC = CODUSU" _
                    + " WHERE DOCCAC = '" & Replace(clave(1), "'", "''") & "' AND TIPCAC = '" & Replace(clave(2), "'", "''") & "' AND NUMCAC = " & Val(clave(3)), "", "", False, False, "", "", False)

                    ' DIBALTIC "N" uses template TICKET2.TXT and the external ticket device.
                    ' DibalPc_Conectar opens that device only under the same setting. Otherwise
                    ' the ticket uses TICKET1.TXT and goes to DibalPrinter.
                    If Par("DIBALTIC") = "N" Then
                        Crea_Bmp_DibalPC(dss, Glo_Path & "ticket.bmp", "TICKET2.TXT")
                        Crea_Ticket_Bmp_Ok()
                        ' The Using block disposes the Bitmap straight after sending it, releasing
                        ' GDI+'s hold on ticketok.bmp so the next ticket can overwrite the file.
                        Using x As New Bitmap(Glo_Path & "ticketok.bmp")
                            DibalTicket.DirectIO(205, 0, x)
                        End Using
                    Else
                        Crea_Bmp_DibalPC(dss, Glo_Path & "ticket.bmp", "TICKET1.TXT")
                        Crea_Ticket_Bmp_Ok()

                        DibalPrinter.DirectIO(210, 0, DBNull.Value)
                        DibalPrinter.DirectIO(215, 0, DBNull.Value)
                        DibalPrinter.PrintBitmap(PrinterStation.Receipt, Glo_Path & "ticketok.bmp", 0, 0)
                    End If


                Case 1002   '-- Zero
                    ' Zeroes through the OPOS ZeroScale method, whereas case 51 does it through
                    ' DirectIO 225.
                    DibalPc.ZeroScale()

                Case 1003   '-- Corte de papel
                    DibalPrinter.MarkFeed(PrinterMarkFeeds.ToNextTopOfForm)

                Case 1004   '-- Imprimir Etiquetas
                    DibalPrinter.DirectIO(210, 0, DBNull.Value)
                    DibalPrinter.DirectIO(215, 0, DBNull.Value)
                    ' Prints etiqueta.bmp from Glo_Path on the slip station; the file must already
                    ' exist there.
                    DibalPrinter.PrintBitmap(PrinterStation.Slip, Glo_Path & "etiqueta.bmp", 0, 0)

                Case 1005   '-- Cajón abrir
                    ' Cases 1005 and 1006 differ only in the data value, 1 or 0, passed to
                    ' DirectIO 115.
                    DibalPrinter.DirectIO(115, 1, DBNull.Value)

                Case 1006   '-- Cajón Cerrar
                    DibalPrinter.DirectIO(115, 0, DBNull.Value)

                ' Codes 9, 52 and 53 are accepted without any device action and return "0".
                Case 9

                Case 52

                Case 53

                Case Else
                    ' Unknown codes only show this message; Resultado stays "0".
                    MsgBox("DibalPC función no programada " & MsgBal)


            End Select


        Catch ex As Exception
            ' On an exception the default result is "". Every form named "TPV-TAC" gets focus back
            ' and the command that focuses its text field.
            Resultado = ""
            ' The loop starts at 1, so index 0 of Forms is never checked.
            For z As Integer = 1 To UBound(Forms)
                If Forms(z).Nombre = "TPV-TAC" Then
                    Forms(z).Panta.Focus()
                    Forms(z).Panta.Procesa_Funcion("FUN-ENFOCA-TXT=!P-TACDEFTXT")
                End If
            Next
            ' Known device messages are matched by substring and become uppercase texts for the
            ' caller. If more than one matches, the last check wins.
            If InStr(ex.Message, "Retire el peso") > 0 Then Resultado = "RETIRE EL PESO DEL PLATO Y VUELVA A SELECCIONAR ARTÍCULO"
            If InStr(ex.Message, "Peso cero") > 0 Then Resultado = "PESO CERO"
            If InStr(ex.Message, "No se ha seleccionado") > 0 Then Resultado = "NO SE HA SELECCIONADO NINGÚN ARTÍCULO"

            ' Only unrecognised errors show the full exception; they still return "".
            If Resultado = "" Then
                MsgBox(ex.Message + " " + ex.ToString)

            End If
        End Try

        ' Returns "0" when no exception occurred, including unknown codes and development mode.
        Return Resultado
    End Function

    ''' <summary>
    ''' Runs only when PosExplorer is Nothing and all five Active flags are False, that is, on the
    ''' first call or after Dibal_Cierra_Dispositivos. The devices are enumerated once per
    ''' connection.
    ''' </summary>
    Public Sub DibalPc_Conectar()
        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then Exit Sub
        If PosExplorer Is Nothing And
           ScaleActive = False And
           PrinterActive = False And
           PrinterSecondActive = False And
           CashDrawerActive = False And
           TicketActive = False Then

            PosExplorer = New PosExplorer
            Dim devicesByKey As DeviceCollection = PosExplorer.GetDevices(DeviceCompatibilities.OposAndCompatibilityLevel1)
            If ScaleActive = False Then
                For Each dcol As DeviceInfo In devicesByKey
                    ' Only entries with a hardware path are considered. The service object name is
                    ' compared in uppercase, so its case does not matter.
                    If dcol.HardwarePath IsNot Nothing Then
                        If (UCase(dcol.ServiceObjectName) = "DIBAL SCALE") Then
                            ' BalPcInfo is module state. Dibal_Cierra_Dispositivos does not clear
                            ' it, so if a later call finds no matching device, the earlier info is
                            ' still used.
                            BalPcInfo = dcol
                            Exit For
                        End If
                    End If
                Next dcol

                If BalPcInfo IsNot Nothing Then
                    ' PosDevice is shared by every device opened here; each typed field such as
                    ' DibalPc keeps its own reference.
                    PosDevice = PosExplorer.CreateInstance(BalPcInfo)

                    ' The scale is opened but not claimed or enabled here, unlike the ticket
                    ' printer.
                    PosDevice.Open()
                    AddHandler PosDevice.DirectIOEvent, AddressOf posScale_OnDirectIOEvent
                    DibalPc = PosDevice

                    ScaleActive = True

                    ' Sent right after opening, before any command from DibalBalPC.
                    DibalPc.DirectIO(Convert.ToInt32(260), Convert.ToInt32(1), DBNull.Value)   '-- Power State  Offline Simulado
                End If
            End If

            If False And PrinterActive = False Then
                For Each dcol As DeviceInfo In devicesByKey
                    If dcol.HardwarePath IsNot Nothing Then
                        If (UCase(dcol.ServiceObjectName) = "DIBAL POSPRINTER") Then
                            BalPrinterInfo = dcol
                            Exit For
                        End If
                    End If
                Next dcol

                If BalPrinterInfo IsNot Nothing Then
                    PosDevice = PosExplorer.CreateInstance(BalPrinterInfo)

                    PosDevice.Open()
                    PosDevice.Claim(1000)
                    PosDevice.DeviceEnabled = True
                    DibalPrinter = PosDevice

                    PrinterActive = True

                    AddHandler DibalPrinter.StatusUpdateEvent, AddressOf StatusUpdateEventHandler

                End If
            End If

            ' Must match the DIBALTIC test in DibalBalPC case 1001, which sends tickets to
            ' DibalTicket only under "N".
            If Par("DIBALTIC") = "N" Then
                If TicketActive = False Then
                    For Each dcol As DeviceInfo In devicesByKey
                        If dcol.HardwarePath IsNot Nothing Then
                            If (UCase(dcol.ServiceObjectName) = "DIBAL POSPRINTER EXTERNAL") Then
                                PosDevice = PosExplorer.CreateInstance(dcol)

                                PosDevice.Open()
                                ' Claim waits up to 1000 ms for exclusive access, and
                                ' DeviceEnabled must be set after the claim for the device to
                                ' accept output.
                                PosDevice.Claim(1000)
                                PosDevice.DeviceEnabled = True
                                DibalTicket = PosDevice

                                TicketActive = True

                                AddHandler DibalTicket.StatusUpdateEvent, AddressOf StatusUpdateEventHandler
                                ' Only the first matching external printer is opened.
                                Exit For
                            End If
                        End If
                    Next dcol

                End If
            End If

            If False And PrinterSecondActive = False Then
                For Each dcol As DeviceInfo In devicesByKey
                    If dcol.HardwarePath IsNot Nothing Then
                        If (UCase(dcol.ServiceObjectName) = "DIBAL POSPRINTER SECOND") Then
                            BalPrinterSecondInfo = dcol
                            Exit For
                        End If
                    End If
                Next dcol

                If BalPrinterSecondInfo IsNot Nothing Then
                    PosDevice = PosExplorer.CreateInstance(BalPrinterSecondInfo)

                    PosDevice.Open()
                    PosDevice.Claim(1000)
                    PosDevice.DeviceEnabled = True
                    DibalPrinterSecond = PosDevice

                    PrinterSecondActive = True

                    AddHandler DibalPrinterSecond.StatusUpdateEvent, AddressOf StatusUpdateEventHandler

                End If
            End If


            If False And CashDrawerActive = False Then
                For Each dcol As DeviceInfo In devicesByKey
                    If dcol.HardwarePath IsNot Nothing Then
                        If (UCase(dcol.ServiceObjectName) = "DIBAL CASHDRAWER") Then
                            BalCashDrawerInfo = dcol
                            Exit For
                        End If
                    End If
                Next dcol

                If BalCashDrawerInfo IsNot Nothing Then
                    PosDevice = PosExplorer.CreateInstance(BalCashDrawerInfo)

                    PosDevice.Open()
                    DibalCashDrawer = PosDevice

                    DibalCashDrawer.Claim(1000)
                    DibalCashDrawer.DeviceEnabled = True

                    CashDrawerActive = True

                    AddHandler DibalCashDrawer.StatusUpdateEvent, AddressOf StatusUpdateEventHandler

                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Closes the scale, ticket and main printer if they are active, then clears their flags and
    ''' PosExplorer. PrinterSecondActive and CashDrawerActive are not reset, and DibalPc_Conectar
    ''' proceeds only while both are False.
    ''' </summary>
    Public Sub Dibal_Cierra_Dispositivos()
        If ScaleActive = True Then
            DibalPc.Close()
            DibalPc = Nothing
        End If
        If TicketActive = True Then
            DibalTicket.Close()
            DibalTicket = Nothing
        End If
        If PrinterActive = True Then
            DibalPrinter.Close()
            DibalPrinter = Nothing
        End If
        ' Cerrados, una nueva conexión (DibalPc_Conectar) los vuelve a abrir.
        ScaleActive = False : TicketActive = False : PrinterActive = False : PosExplorer = Nothing

    End Sub
#End Region

End Module
