' Builds two plain-text export files and hands them to outside programs. Etiquetadora_EtxTC fills
' one printer file from per-size label templates: for each pending ETXTC row and each size with a
' quantity, it sets derived columns on the row, publishes the row in Fila_Comun, and runs every
' template line through Traduce_Campos. It then passes the file to Notepad, a configured command
' or a batch file. Envia_Datos_Capturador writes client and article/barcode lists for a handheld
' capturer, capped by a user-chosen count, and then runs ptcomm3.exe to transfer them over a COM
' port.
Imports System.IO.Ports
Imports System.Management
Imports System.Drawing.Printing
Imports Gma.QrCodeNet.Encoding
Imports Microsoft.PointOfService
Imports MimeKit
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports MailKit
Imports [Select].Pdf

Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' Campo_Etiqueta names the row column that holds the template file name, used only when
    ''' Etiqueta_Fija is empty; Cli and Die are passed, quotes doubled, to the price function when a
    ''' template contains !D-PVP.
    ''' </summary>
    Sub Etiquetadora_EtxTC(ByVal Campo_Etiqueta As String, ByVal Etiqueta_Fija As String, ByVal Cli As String, ByVal Die As String)
        Dim Ds_Mant As DataSet, Ds_Art As DataSet
        Dim Linea As String, Fichero As String
        Dim I As Integer
        Dim R_Mant As DataRow
        Dim Talla As Short
        Dim C20 As System.Int64
        Dim Argumento As String, Fichero_Etiqueta As String
        Dim Espacio_C As Int16 = 0
        Dim Espacio_E As Int16 = 0
        Dim Espacio_D As Int16 = 0
        Dim Codigo_Art As String
        Dim PCR As Double

        ' Counting the letters gives minimum widths: an ETIQTYC value of "MMMMMCCCTT" gives
        ' Espacio_C=5 for the model, Espacio_E=3 for the colour and Espacio_D=2 for the size name.
        Argumento = Par("ETIQTYC")
        For I = 1 To Len(Argumento)
            Select Case Mid(Argumento, I, 1)
                Case "M"
                    Espacio_C = Espacio_C + 1
                Case "C"
                    Espacio_E = Espacio_E + 1
                Case "T"
                    Espacio_D = Espacio_D + 1
            End Select
        Next
        Fichero = WsofysPath & "\ETIQTC.TXT"
        ' Errors are ignored only around Kill, so a missing previous file does not stop the run;
        ' Err.Clear drops the error it may have left.
        On Error Resume Next
        Kill(Fichero)
        On Error GoTo 0
        Err.Clear()
        ' File number 2 stays open for the whole run, while number 1 is reopened for every size,
        ' so each template pass must close it before the next FileOpen(1).
        FileOpen(2, Fichero, OpenMode.Output)
        ' True until the first template has been copied; later passes keep only drawing commands,
        ' so setup lines are not repeated for each label.
        Dim Cabecera As Boolean = True
        ' The empty TALLA, NTTAL, EAN13 and CAN columns are placeholders, overwritten for each
        ' size before the template lines are translated.
        Linea = "SELECT '' AS TALLA, '' AS NTTAL, '' AS EAN13, 0 AS CAN, ETXTC.*, *, ETCAR1MODE, ETCOM1MODE, ETCOM2MODE, ETCOM3MODE " _
               & "FROM ETXTC INNER JOIN MODE ON MODETXTC = CODMODE " _
               & "INNER JOIN TAL ON TALMODE = CODTAL  "
        Ds_Mant = Datos.Sel(Linea)
        For Each R_Mant In Ds_Mant.Tables(0).Rows
            QuitarNulos(R_Mant)
            If Not Nada(Etiqueta_Fija, False) Then
                Fichero_Etiqueta = Glo_Path & "ETIQUETAS\" & Etiqueta_Fija
            Else
                Fichero_Etiqueta = Glo_Path & "ETIQUETAS\" & R_Mant(Campo_Etiqueta)
            End If
            ' A missing template gives a warning and skips the whole row, so none of its sizes is
            ' written.
            If Not Existe_fic(Fichero_Etiqueta) Then
                MsgBox("AVISO: Modelo " & R_Mant("MODETXTC") & " no existe el formato de etiqueta " & vbCrLf & "Fichero:" & Fichero_Etiqueta & vbCrLf & "Campo de base de datos: " & Campo_Etiqueta)
            Else
                For Talla = 1 To Max_Tallas
                    ' Only sizes with a non-zero quantity are printed; with C03ETXTC = 2, size 3
                    ' gets CAN = 2 and NTTAL from NT03TAL.
                    If R_Mant("C" & Format(Talla, "00") & "ETXTC") <> 0 Then
                        R_Mant("TALLA") = Talla
                        R_Mant("NTTAL") = R_Mant("NT" & Format(Talla, "00") & "TAL")
                        R_Mant("CAN") = R_Mant("C" & Format(Talla, "00") & "ETXTC")

                        ' The EAN uses the model's own EAN code when it has one, and otherwise the
                        ' model code.
                        If Not Nada(R_Mant("MODEANMODE"), False) Then
                            Codigo_Art = R_Mant("MODEANMODE")
                        Else
                            Codigo_Art = R_Mant("MODETXTC")
                        End If
                        R_Mant("EAN13") = Genera_Ean13_TYC(Codigo_Art, R_Mant("COLETXTC"), Talla)
                        R_Mant("MODETXTC") = Cadena(R_Mant("MODETXTC"))
                        ' Values are left-padded with spaces to the width counted above: with
                        ' width 5, model "123" becomes "  123". Longer values are left as they
                        ' are.
                        If Len(R_Mant("MODETXTC")) < Espacio_C Then
                            R_Mant("MODETXTC") = Replace(Space(Espacio_C - Len(R_Mant("MODETXTC"))), "0", " ") & R_Mant("MODETXTC")
                        End If
                        R_Mant("COLETXTC") = Cadena(R_Mant("COLETXTC"))
                        If Len(R_Mant("COLETXTC")) < Espacio_E Then
                            R_Mant("COLETXTC") = Replace(Space(Espacio_E - Len(R_Mant("COLETXTC"))), "0", " ") & R_Mant("COLETXTC")
                        End If
                        R_Mant("NTTAL") = Cadena(R_Mant("NTTAL"))
                        If Len(R_Mant("NTTAL")) < Espacio_D Then
                            R_Mant("NTTAL") = Replace(Space(Espacio_D - Len(R_Mant("NTTAL"))), "0", " ") & R_Mant("NTTAL")
                        End If
                        ' The current row is assigned before any template line goes through
                        ' Traduce_Campos, and is cleared again after the file is closed.
                        Fila_Comun = R_Mant
                        FileOpen(1, Fichero_Etiqueta, OpenMode.Input)
                        Do
                            If EOF(1) Then Exit Do
                            Linea = LineInput(1)
                            If Not Cabecera Then
                                ' After the first pass, a template whose path lacks "ZEBRA"
                                ' contributes only lines containing PRINT, BARCODE, TEXT or CLS.
                                ' Other lines are blanked and later skipped, while ZEBRA templates
                                ' are copied whole every time.
                                If InStr(Fichero_Etiqueta, "ZEBRA") <= 0 And Not (InStr(Linea, "PRINT") > 0 Or InStr(Linea, "BARCODE") > 0 Or InStr(Linea, "TEXT") > 0 Or InStr(Linea, "CLS") > 0) Then Linea = ""
                            End If
                            ' The price comes from a database function keyed by model, colour,
                            ' size, client, Die and today's date. Its first column is formatted by
                            ' mk_edit and replaces the !D-PVP marker.
                            If InStr(Linea, "!D-PVP") > 0 Then
                                Ds_Art = Datos.Sel("SELECT DBO.FN_PRECIO_TYC('" & Replace(Cadena(R_Mant("MODETXTC")), "'", "''") & "', '" & Replace(Cadena(R_Mant("COLETXTC")), "'", "''") & "', " & Talla & ", '" & Replace(Cadena(Cli), "'", "''") & "', '" & Replace(Cadena(Die), "'", "''") & "','" & Glo_Hoy & "')")
                                QuitarNulos(Ds_Art.Tables(0).Rows(0))
                                PCR = Ds_Art.Tables(0).Rows(0)(0)
                                Linea = Replace(Linea, "!D-PVP", mk_edit("2", Valor(PCR), True))
                            End If
                            Linea = Traduce_Campos(Linea)
                            ' Lines that end up empty, including those blanked by the filter
                            ' above, are not written.
                            If Not Nada(Linea) Then PrintLine(2, Linea)
                        Loop
                        FileClose(1)
                        ' Cleared only after a template has been written, so if no row has a
                        ' quantity, nothing is ever filtered.
                        Cabecera = False
                    End If
                Next
            End If
        Next
        FileClose(2)
        ' Shared state set during the run is reset so later users of Fila_Comun and
        ' Edita_Numeros_Ds_Comun do not see this row.
        Edita_Numeros_Ds_Comun = False
        Fila_Comun = Nothing
        MsgBox("Prepare la impresora y pinche en aceptar para imprimir el fichero " & vbCrLf & vbCrLf & Fichero)
        ' Development flags open the file in Notepad instead of printing it.
        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
            Shell("NOTEPAD " & Fichero, AppWinStyle.MaximizedFocus)
        Else
            ' A configured IMPETIBAT command gets the file name appended. It runs visibly only
            ' when it contains NOTEPAD and hidden otherwise.
            If Par("IMPETIBAT") <> "" Then
                Linea = Traduce_Parametros(Par("IMPETIBAT"))
                If InStr(Linea, "NOTEPAD") > 0 Then
                    Shell(Linea & " " & Fichero, AppWinStyle.MaximizedFocus)
                Else
                    Shell(Linea & " " & Fichero, AppWinStyle.Hide)
                End If
            Else
                ' Without a configured command, the choice between IMPRIME2.BAT and IMPRIME.BAT
                ' depends on whether the file path contains "ETIQE".
                If InStr(Fichero, "ETIQE") > 0 Then
                    Shell(AppDrive & "\WSOFYS-7\IMPRIME2.BAT " & Fichero, AppWinStyle.Hide)
                Else
                    Shell(AppDrive & "\WSOFYS-7\IMPRIME.BAT " & Fichero, AppWinStyle.Hide)
                End If
            End If
        End If
        C20 = FileLen(Fichero)
    End Sub

    ''' <summary>
    ''' Writes CAP-CLI.TXT and CAP-ART.TXT as tab-separated code/description lines, then runs the
    ''' transfer program unless the company is MELLENIA.
    ''' </summary>
    Private Sub Envia_Datos_Capturador()
        Dim D_S As DataSet
        Dim D_R As DataRow
        Dim I As Integer, J As Integer

        Dim Contador_Articulos As Integer
        Dim Maximo_Articulos As Integer = 400000
        Dim Linea As String, Deposito As String, Loc As String
        Dim SQL As String
        Dim A_S_Z_S As Boolean
        Dim Ds_C As DataSet, Ds_T As DataSet

        Dim Movimientos As Boolean

        Dim V_S_C As Boolean
        Dim Talla As Int16, Num_Color As Int16
        Dim D_F As Boolean
        Dim Muestra_Talla_Paso_1 As Integer, Muestra_Talla_Paso_2 As Integer, Muestra_Talla_Paso_3 As Integer
        Dim Nom_Eta As String
        Dim Proveedor_Art As String, Fecha_Ini_Art As String, Fecha_Fin_Art As String, Sel_Art As String

        ' The limit applies to the counted article and AEA lines. The default is 400000.
        Maximo_Articulos = Valor(InputBox("Límite de referencias", "LÍMITE", Maximo_Articulos))

        Rarena()
        ' Only client 9999 is exported to the client list.
        SQL = "SELECT CODCLI,NOMCLI FROM CLI WHERE CODCLI = 9999"
        D_S = Datos.Sel(SQL)

        FileOpen(1, AppDrive & "\WSOFYS-7\CAP-CLI.TXT", OpenMode.Output)

        For Each D_R In D_S.Tables(0).Rows
            Linea = D_R("CODCLI") & vbTab & D_R("NOMCLI")
            PrintLine(1, Linea)
        Next
        FileClose(1)

        Contador_Articulos = 0

        Dim Depura_Ant As Boolean = Depura_Fic
        Depura_Fic = False
        Depura_Fic = Depura_Ant
        ' Answering Yes prefixes each article description with entries minus sales.
        If MsgBoxResult.Yes = MsgBox("¿Desea añadir información de existencias?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
            V_S_C = True
        End If

        ' The three step numbers decide which pass of the inner loop writes which kind of line:
        ' EAN, article code or CO1ART. CALVALIA moves the CO1ART lines to the first pass, the EAN
        ' lines to the second and the article code lines to the third.
        Muestra_Talla_Paso_1 = 1 'NUMERO DE PASO EN EL QUE SE MUESTRA LA TALLA EN EL BUCLE QUE SIGUE
        Muestra_Talla_Paso_2 = 2 'NUMERO DE PASO EN EL QUE SE MUESTRA LA TALLA EN EL BUCLE QUE SIGUE
        Muestra_Talla_Paso_3 = 3 'NUMERO DE PASO EN EL QUE SE MUESTRA LA TALLA EN EL BUCLE QUE SIGUE
        If Empresa("CALVALIA") Then
            Muestra_Talla_Paso_3 = 1
            Muestra_Talla_Paso_1 = 2
            Muestra_Talla_Paso_2 = 3
        End If

        FileOpen(1, AppDrive & "\WSOFYS-7\CAP-ART.TXT", OpenMode.Output)
        ' Without size handling, lines come from articles and their stock in warehouse Par("WAL");
        ' with it, one EAN line is built per model, colour and active size.
        If Glo_Tallas = False Then
            Proveedor_Art = InputBox("INDIQUE PROVEEDOR", "INDIQUE PROVEEDOR", "0")
            Fecha_Ini_Art = InputBox("DESDE FECHA DE ALTA DEL ARTÍCULO", "DESDE FECHA DE ALTA DEL ARTÍCULO", "")
            If Not Nada(Fecha_Ini_Art) Then
                Fecha_Ini_Art = mk_fec(Fecha_Ini_Art)
            End If
            Fecha_Fin_Art = InputBox("HASTA FECHA DE ALTA DEL ARTÍCULO", "HASTA FECHA DE ALTA DEL ARTÍCULO", "")
            If Not Nada(Fecha_Fin_Art) Then
                Fecha_Fin_Art = mk_fec(Fecha_Fin_Art)
            End If

            Sel_Art = ""
            ' The supplier filter is added when a supplier is given, and the date filter only when
            ' both dates are filled in.
            If Not Nada(Proveedor_Art, True) Then Sel_Art = " AND PROART = " & Valor(Proveedor_Art)
            If Not Nada(Fecha_Ini_Art) And Not Nada(Fecha_Fin_Art) Then Sel_Art = Sel_Art & Construct(Fecha_Ini_Art & ":" & Fecha_Fin_Art, "FEAART", "F")
            ' This assignment replaces the filter instead of appending to it, so MELLENIA drops
            ' the supplier and date filters.
            If Empresa("MELLENIA") Then Sel_Art = " AND BLQART <> 'S' "
            ' The ordering puts the most recently sold articles first, so a limit that is reached
            ' cuts off the older ones.
            SQL = "SELECT CODART,DESART,EANART,CO1ART,SALARA,ENTARA,LOTARA,BLQART FROM ART LEFT JOIN ARA ON ART.CODART = ARA.ARTARA WHERE INVART = 'S' AND ARA.ALMARA = " & Par("WAL") & Sel_Art & " ORDER BY UFVART DESC, SALARA DESC"
            D_S = Datos.Sel(SQL)
            ' J=1 writes articles with non-zero sales and J=2 those with zero sales. Within each,
            ' the three passes write all lines of one kind before the next kind.
            For J = 1 To 2
                'Primero los que tienen "resto" en la salida. Se graban en el fichero todos, y se controla el total máximo
                For I = 1 To 3
                    For Each D_R In D_S.Tables(0).Rows
                        A_S_Z_S = True
                        If Empresa("CALVALIA") Then
                            ' For CALVALIA, articles with no entries and no sales are skipped.
                            If D_R("SALARA") = 0 And D_R("ENTARA") = 0 Then A_S_Z_S = False
                        End If
                        ' EAN lines need a non-empty EANART and, for CALVALIA, some entries or
                        ' sales.
                        If I = Muestra_Talla_Paso_1 AndAlso (J = 1 And Valor(D_R("SALARA")) <> 0 Or J = 2 And Valor(D_R("SALARA")) = 0) AndAlso (A_S_Z_S And Not Nada(D_R("EANART"))) Then
                            Deposito = Cadena(D_R("DESART"))
                            If V_S_C Then
                                ' With ENTARA 10 and SALARA 4, the description is prefixed with 6
                                ' as formatted by mk_edit.
                                Deposito = mk_edit("1", Valor(D_R("ENTARA")) - Valor(D_R("SALARA"))) & " " & Deposito
                            End If
                            Linea = D_R("EANART") & vbTab & Deposito
                            PrintLine(1, Linea)
                            Contador_Articulos = Contador_Articulos + 1
                        End If
                        If I = Muestra_Talla_Paso_2 Then
                            ' CALVALIA, GALMEBEX and SYNOVO never get the article-code line.
                            If Empresa("CALVALIA") Then A_S_Z_S = False
                            If (J = 1 And Valor(D_R("SALARA")) <> 0 Or J = 2 And Valor(D_R("SALARA")) = 0) AndAlso (A_S_Z_S And Not Empresa("GALMEBEX") And Not Empresa("SYNOVO")) Then
                                Deposito = Cadena(D_R("DESART"))
                                If V_S_C Then
                                    Deposito = mk_edit("1", Valor(D_R("ENTARA")) - Valor(D_R("SALARA"))) & " " & Deposito
                                End If
                                ' The article code gets "." and the lot appended when LOTARA is
                                ' filled.
                                Loc = Trim(D_R("CODART"))
                                If Not Nada(D_R("LOTARA")) Then Loc = Loc & "." & D_R("LOTARA")
                                Linea = Loc & vbTab & Deposito
                                PrintLine(1, Linea)
                                Contador_Articulos = Contador_Articulos + 1
                            End If
                        End If
                        ' CO1ART lines need a non-empty CO1ART. They use the trimmed description,
                        ' while the other two kinds use Cadena.
                        If I = Muestra_Talla_Paso_3 AndAlso (J = 1 And Valor(D_R("SALARA")) <> 0 Or J = 2 And Valor(D_R("SALARA")) = 0) AndAlso (A_S_Z_S And Not Nada(D_R("CO1ART"))) Then
                            Deposito = Trim(D_R("DESART"))
                            If V_S_C Then
                                Deposito = mk_edit("1", Valor(D_R("ENTARA")) - Valor(D_R("SALARA"))) & " " & Deposito
                            End If
                            Linea = D_R("CO1ART") & vbTab & Deposito
                            PrintLine(1, Linea)
                            Contador_Articulos = Contador_Articulos + 1
                        End If
                        ' Each of the three nested loops checks the counter, so all of them stop
                        ' as soon as it passes the limit.
                        If Contador_Articulos > Maximo_Articulos Then Exit For
                    Next
                    If Contador_Articulos > Maximo_Articulos Then Exit For
                Next
                If Contador_Articulos > Maximo_Articulos Then Exit For
            Next
        Else
            ' Lines in this branch do not add to Contador_Articulos, so the limit does not cut
            ' them.
            SQL = "SELECT * FROM MODE"
            D_S = Datos.Sel(SQL)
            For Each D_R In D_S.Tables(0).Rows
                For Num_Color = 1 To Max_Colores
                    If Not Nada(D_R("C" & Format(Num_Color, "00") & "MODE")) Then
                        For Talla = 1 To Max_Tallas
                            If Valor(D_R("T" & Format(Talla, "00") & "MODE")) = 1 Then
                                ' The size and colour lookups are repeated for every active size.
                                ' A colour name is taken only when D_F comes back False, and is
                                ' blank otherwise.
                                Ds_T = Datos.Get_Tal(D_F, D_R("TALMODE"), "*")
                                Ds_C = Datos.Get_Clr(D_F, D_R("C" & Format(Num_Color, "00") & "MODE"), "*")
                                If D_F = False Then
                                    Nom_Eta = Ds_C.Tables(0).Rows(0)("NOMCLR")
                                Else
                                    Nom_Eta = ""
                                End If
                                ' Example layout: EAN, tab, then the model description followed by
                                ' " C:" with the colour name and " T:" with the size name from
                                ' column Tnn of the size table.
                                Linea = Modelo_Color_Talla_Ean(D_R("CODMODE"), D_R("C" & Format(Num_Color, "00") & "MODE"), Talla) & vbTab & Trim(D_R("DESMODE")) & " C:" & Trim(Nom_Eta) & " T:" & Trim(Ds_T.Tables(0).Rows(0)("T" & Format(Talla, "00") & "TAL"))
                                PrintLine(1, Linea)
                            End If
                        Next
                    End If
                Next
            Next
        End If
        ' Extra barcodes from AEA are appended with their article description and count toward the
        ' same limit.
        SQL = "SELECT AEA.*, DESART FROM AEA INNER JOIN ART ON AEA.ARTAEA = ART.CODART"
        D_S = Datos.Sel(SQL)
        For Each D_R In D_S.Tables(0).Rows
            Movimientos = True
            ' CALVALIA writes no AEA barcodes, although the loop still runs over them.
            If Empresa("CALVALIA") Then Movimientos = False
            If Movimientos Then
                Deposito = Cadena(D_R("DESART"))
                Linea = D_R("EANAEA") & vbTab & Deposito
                PrintLine(1, Linea)
                Contador_Articulos = Contador_Articulos + 1
            End If
            If Contador_Articulos > Maximo_Articulos Then Exit For
        Next

        FileClose(1)

        ' A missing CAPCOM parameter falls back to port 2.
        Dim Puerto As String = Par("CAPCOM")
        If Nada(Puerto) Then Puerto = "2" 'Por defecto está en la COM2 del ordenador
        If Not Empresa("MELLENIA") Then 'En MELLENIA usan ubuntu y no es necesario (ni viable) hacer estas operaciones en ubuntu
            ' Shell waits for ptcomm3 to finish, so Rnormal runs only after the transfer program
            ' exits.
            If Existe_fic(AppDrive & "\jgplus5\ptcomm3.exe", True) Then
                Shell(AppDrive & "\jgplus5\ptcomm3 /comport:" & Puerto & " /ptaddr:A /batch:" & AppDrive & "\wsofys-7\PT600ENV.TXT", AppWinStyle.NormalFocus, True)
            ElseIf Existe_fic(AppDrive & "\jgplus5\ptcomm.exe") Then
                FileCopy(AppDrive & "\jgplus5\ptcomm.exe", AppDrive & "\jgplus5\ptcomm3.exe")
                MsgBox("Ha sido configurado ptcomm.exe. Inténtelo de nuevo.")
            End If
        End If
        Rnormal()

    End Sub

End Class
