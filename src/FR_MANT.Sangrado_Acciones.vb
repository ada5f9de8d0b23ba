' Lays out nested action statements as tab-indented text, opens, reads and closes a serial port,
' prints a PDF through an external reader, and lets the user draw a signature on a bitmap.
' Sangrado_Acciones calls itself on the parts it gets from Get_Partes and the fields it gets from
' Get_Campos, adding one tab per nesting level. Abre_Com1 sets up com1, which
' Get_Linea_Etiquetadora reads from, and Cierra_Com1 releases it. The signature handlers share
' Firmar_bit and the Firmar_ mouse fields. MouseMove and Firmar_Datos draw onto Firmar_bit, which
' Firmar_Borrar replaces with a blank white bitmap.
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Wordparser
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading
Imports System.Net.Mail
Imports MimeKit
Imports MailKit


Partial Public Class FR_MANT
    Inherits Form




    ''' <summary>
    ''' Returns Acciones spread over several lines, with Nivel tabs before nested content. Plain
    ''' text, a single part without FUN-, and a statement that opens with "(" but does not end with
    ''' ")" come back unchanged. Several parts are laid out one by one at the same level. A single
    ''' FUN- statement that qualifies is laid out field by field at Nivel + 1, with "|" separators
    ''' on indented lines. Some statements first have their empty fields filled with fixed
    ''' placeholder words.
    ''' </summary>
    Function Sangrado_Acciones(ByVal Acciones As String, ByVal Nivel As Short) As String
        Dim Fun_Pri As Boolean = False
        Dim Sangra As Boolean = False
        Dim Resultado As String
        Dim Parte() As String
        Dim Campo() As String
        Dim Campo2() As String
        Dim I As Short
        Dim Pos_Abierto As Short
        Dim Sangra2 As Boolean
        Sangra2 = False


        Sangra = False
        ' Sangra records whether the whole input is wrapped in parentheses. Later it decides
        ' whether parts are wrapped again before recursion and whether the closing parenthesis
        ' gets its own line.
        If Nada(Acciones, False) = False Then
            Acciones = Cadena(Acciones)

            If Mid(Acciones, 1, 1) = "(" And Mid(Acciones, Len(Acciones), 1) = ")" Then
                Sangra = True
            Else

                If Mid(Acciones, 1, 1) = "(" Then
                    Return Acciones
                Else
                    Sangra = False
                End If
            End If

        End If

        ' A statement holding FUN- and .ACC. and ending in ")." is cut at the first .ACC.: the
        ' head through .ACC. stays on one line, the rest without its final "." is laid out from
        ' level 0, and the "." goes on its own line. For "FUN-A.ACC.(B)." Pos_Abierto is 6, the
        ' head is the first 10 characters and the body is Mid(Acciones, 11, 3) = "(B)". Input
        ' starting with "(" never reaches this, because the check above already returned it.
        If InStr(Acciones, ".ACC.") > 0 Then
            If InStr(Acciones, "FUN-") > 0 And Mid(Acciones, Len(Acciones) - 1, 2) = ")." Then
                Pos_Abierto = InStr(Acciones, ".ACC.")
                Resultado = Mid(Acciones, 1, Pos_Abierto + 4) + vbCrLf + Sangrado_Acciones(Mid(Acciones, Pos_Abierto + 5, Len(Acciones) - (Pos_Abierto + 5)), 0) + vbCrLf + "."
                Return Resultado
            End If
        End If

        Resultado = ""
        Parte = Get_Partes(Acciones)
        ' A single part with no FUN- in it needs no layout.
        If UBound(Parte) = 1 Then
            If InStr(Acciones, "FUN-") = 0 Then
                Return Acciones
            End If

            ' The field array is stretched to index 5 so that fields 4 and 5 exist even when the
            ' statement gave fewer. Empty ones get placeholder words, and the statement is rebuilt
            ' and re-split so the steps below see the filled version.
            If Mid(Acciones, 1, 16) = "(FUN-MENSAJE-CA=" Then
                Campo = Get_Campos(Parte(1))
                If UBound(Campo) <> 5 Then
                    ReDim Preserve Campo(5)
                End If
                Fun_Pri = False
                If Nada(Campo(4), False) Then
                    Fun_Pri = True
                    Campo(4) = "ACCFIN"
                End If
                If Nada(Campo(5), False) Then
                    Fun_Pri = True
                    Campo(5) = "NOFIJO"
                End If
                If Fun_Pri = True Then
                    Acciones = "("
                    For I = 1 To UBound(Campo)
                        Acciones = Acciones + Campo(I) + "|"
                    Next
                    ' Drops the "|" left after the last field.
                    Acciones = Mid(Acciones, 1, Len(Acciones) - 1)
                    Acciones = Acciones + ")"
                    Parte = Get_Partes(Acciones)
                End If
            End If


            '(FUN-BUCLEDATOS=
            If Mid(Acciones, 1, 16) = "(FUN-BUCLEDATOS=" Then
                ' The second field is laid out one level deeper on a new line after the first.
                ' Parte still holds the original statement's parts for the steps below.
                Campo = Get_Campos(Parte(1))

                Acciones = "(" + Campo(1) + "|" + vbCrLf + Sangrado_Acciones(Campo(2), Nivel + 1) + ")"

            End If

            '(FUN-CONDVALORS=
            If Mid(Acciones, 1, 16) = "(FUN-CONDVALORS=" Then
                ' Only an exact field count is filled in. Any other count shows a warning box and
                ' leaves the statement as it is, and layout carries on.
                Campo = Get_Campos(Parte(1))
                If UBound(Campo) <> 3 Then
                    MsgBox("AVISO: Instrucción " + vbCrLf + vbCrLf + Acciones + vbCrLf + vbCrLf + "Número de campos erróneo")
                Else
                    Fun_Pri = False
                    If Nada(Campo(2), False) Then
                        Fun_Pri = True
                        Campo(2) = "CONDACCSI"
                    End If
                    If Nada(Campo(3), False) Then
                        Fun_Pri = True
                        Campo(3) = "CONDACCNO"
                    End If
                    If Fun_Pri = True Then
                        Acciones = "(" + Campo(1) + "|" + Campo(2) + "|" + Campo(3) + ")"
                        Parte = Get_Partes(Acciones)
                    End If
                End If
            End If

            '(FUN-INSTRUCSQX
            If Mid(Acciones, 1, 16) = "(FUN-INSTRUCSQX=" Then
                ' Same pattern with four fields: fields 2 to 4 get placeholders when empty.
                Campo = Get_Campos(Parte(1))
                If UBound(Campo) <> 4 Then
                    MsgBox("AVISO: Instrucción " + vbCrLf + vbCrLf + Acciones + vbCrLf + vbCrLf + "Número de campos erróneo")
                Else
                    Fun_Pri = False
                    If Nada(Campo(2), False) Then
                        Fun_Pri = True
                        Campo(2) = "SQXACCINI"
                    End If
                    If Nada(Campo(3), False) Then
                        Fun_Pri = True
                        Campo(3) = "SQXACCFIN"
                    End If
                    If Nada(Campo(4), False) Then
                        Fun_Pri = True
                        Campo(4) = "SQXACCERR"
                    End If
                    If Fun_Pri = True Then
                        Acciones = "(" + Campo(1) + "|" + Campo(2) + "|" + Campo(3) + "|" + Campo(4) + ")"
                        Parte = Get_Partes(Acciones)
                    End If
                End If
            End If

            '(FUN-ASIGNASELX
            If Mid(Acciones, 1, 16) = "(FUN-ASIGNASELX=" Then
                ' Five fields; fields 3 to 5 get placeholders, fields 1 and 2 are kept as given.
                Campo = Get_Campos(Parte(1))
                If UBound(Campo) <> 5 Then
                    MsgBox("AVISO: Instrucción " + vbCrLf + vbCrLf + Acciones + vbCrLf + vbCrLf + "Número de campos erróneo")
                Else
                    Fun_Pri = False
                    If Nada(Campo(3), False) Then
                        Fun_Pri = True
                        Campo(3) = "SELXACCINI"
                    End If
                    If Nada(Campo(4), False) Then
                        Fun_Pri = True
                        Campo(4) = "SELXACCFIN"
                    End If
                    If Nada(Campo(5), False) Then
                        Fun_Pri = True
                        Campo(5) = "SELXACCERR"
                    End If
                    If Fun_Pri = True Then
                        Acciones = "(" + Campo(1) + "|" + Campo(2) + "|" + Campo(3) + "|" + Campo(4) + "|" + Campo(5) + ")"
                        Parte = Get_Partes(Acciones)
                    End If
                End If
            End If


            '(FUN-ACTU-LISTX
            If Mid(Acciones, 1, 16) = "(FUN-ACTU-LISTX=" Then
                ' Six fields; fields 3 to 6 get placeholders. The statement is rebuilt only when
                ' field 2 has content.
                Campo = Get_Campos(Parte(1))
                If UBound(Campo) <> 6 Then
                    MsgBox("AVISO: Instrucción " + vbCrLf + vbCrLf + Acciones + vbCrLf + vbCrLf + "Número de campos erróneo")
                Else
                    Fun_Pri = False
                    If Nada(Campo(3), False) Then
                        Fun_Pri = True
                        Campo(3) = "NOSEUSA"
                    End If
                    If Nada(Campo(4), False) Then
                        Fun_Pri = True
                        Campo(4) = "LISTXACCINI"
                    End If
                    If Nada(Campo(5), False) Then
                        Fun_Pri = True
                        Campo(5) = "LISTXACCFIN"
                    End If
                    If Nada(Campo(6), False) Then
                        Fun_Pri = True
                        Campo(6) = "LISTXACCERR"
                    End If
                    If Fun_Pri = True And Nada(Campo(2), False) = False Then
                        ' A field 2 that opens with "(" but does not end with ")" gets one more
                        ' pair of parentheses around it.
                        If Mid(Campo(2), 1, 1) = "(" And Mid(Campo(2), Len(Campo(2)), 1) <> ")" Then
                            Campo(2) = "(" + Campo(2) + ")"
                        End If

                        Acciones = "(" + Campo(1) + "|" + Campo(2) + "|" + Campo(3) + "|" + Campo(4) + "|" + Campo(5) + "|" + Campo(6) + ")"
                        Parte = Get_Partes(Acciones)
                    End If
                End If
            End If

            ' Single-part statements whose first 15 characters appear in this list are returned
            ' unchanged, so their fields are never split over lines. InStr searches the list as
            ' one string, so a 15-character prefix matches entries with a trailing "=" as well as
            ' those without.
            If InStr("(FUN-TOTALESDO1,(FUN-CSV-DATC--,(FUN-ENLACECDCM=,(FUN-TEMP-ALERT=,(FUN-REEMPLAZAR=,(FUN-AVISO-BEEP=,(FUN-GRAB-REGIS=,(FUN-GRAB-REGIL=,(FUN-FTP-BORRAF=,(FUN-CAMBIA-ATT=,(FUN-PRECIO-LIN=,(FUN-FTP-SUBIRF=,(FUN-LINDPCFRUT=,(FUN-BORRA-FILA=,(FUN-ASIGNASELE,(FUN-ENVIAR-EMA,(FUN-GRAB-REGIX=,(FUN-CAMBIA-CSS=,(FUN-MODIFI-LIS=,(FUN-CONSTRUYEW=,(FUN-BOTVISIBLE=,(FUN-TXTVISIBLE=,(FUN-LBLVISIBLE=,(FUN-RECALC-EXI=,(FUN-PROCESATRA=,(FUN-MOD-CFGPRE=,(FUN-CONSTRUYE-=,(FUN-MENSAJE-CA,(FUN-CARTERADOC,(FUN-ABRE-PANTA,(FUN-ETIQUETAS-,(FUN-DESBLOQDOC,(FUN-ENLACE-C-A,(FUN-CCOLOR-TXT,(FUN-ENVIAR-FIC,(FUN-ESTILO-CSS,(FUN-CAMBIA-ACC,", Mid(Acciones, 1, 15)) > 0 And UBound(Get_Partes(Acciones)) = 1 Then
                Return Acciones
            Else
                Campo = Get_Campos(Parte(1))
                ' Statements with at most two fields stay on one line unless they start with a
                ' listed prefix. Those, and any statement with three or more fields, are laid out
                ' field by field.
                If UBound(Campo) <= 2 And InStr("(FUN-REGULARIZA,(FUN-SI-ES-PEST,(FUN-COND-MODIF,(FUN-COND-VITXT,(FUN-COND-MO-AL,(FUN-COND-EDITA,(FUN-COND-ENTXT,(FUN-COND-VIBOT,(FUN-COND-SQLSE,(FUN-COND-WILCA,(FUN-COND-CONSU,(FUN-COND-ULTLI,(FUN-COND-CANCE,(FUN-COND-ACTIV,(FUN-COND-CARGA,(FUN-COND-BUSCA,(FUN-COND-EDLIS,(FUN-COND-ENBOT,(FUN-COND-MOLIS,(FUN-COND-EAN13,(FUN-COND-NUEVA,(FUN-COND-ALTAS,(FUN-COND-MODIF,", Mid(Acciones, 1, 15)) = 0 Then
                    Return Acciones
                Else
                    Dim CR As Short
                    For CR = 1 To UBound(Campo)
                        ' Sangra2 is True when Get_Partes yields a single part for the field. Such
                        ' fields get their Nivel + 1 tabs written here, while multi-part fields
                        ' come back from the recursive call already indented line by line.
                        Campo2 = Get_Partes(Campo(CR))
                        If UBound(Campo2) = 1 Then
                            Sangra2 = True
                        Else
                            Sangra2 = False
                        End If
                        If InStr("(FUN-TOTALESDO1,(FUN-CSV-DATC--,(FUN-ENLACECDCM=,(FUN-TEMP-ALERT=,(FUN-REEMPLAZAR=,(FUN-AVISO-BEEP=,(FUN-GRAB-REGIS=,(FUN-GRAB-REGIL=,(FUN-FTP-BORRAF=,(FUN-CAMBIA-ATT=,(FUN-PRECIO-LIN=,(FUN-FTP-SUBIRF=,(FUN-LINDPCFRUT=,(FUN-BORRA-FILA=,(FUN-ASIGNASELE,(FUN-ENVIAR-EMA,(FUN-GRAB-REGIX=,(FUN-CAMBIA-CSS=,(FUN-MODIFI-LIS=,(FUN-CONSTRUYEW=,(FUN-BOTVISIBLE=,(FUN-TXTVISIBLE=,(FUN-LBLVISIBLE=,(FUN-RECALC-EXI=,(FUN-PROCESATRA=,(FUN-MOD-CFGPRE=,(FUN-CONSTRUYE-=,(FUN-MENSAJE-CA,(FUN-CARTERADOC,(FUN-ABRE-PANTA,(FUN-ETIQUETAS-,(FUN-DESBLOQDOC,(FUN-ENLACE-C-A,(FUN-CCOLOR-TXT,(FUN-ENVIAR-FIC,(FUN-ESTILO-CSS,(FUN-CAMBIA-ACC,", Mid(Campo(CR), 1, 15)) > 0 And UBound(Campo2) = 1 Then
                            Sangra2 = True
                        End If
                        ' Each non-empty field after the first starts on a new line.
                        If CR <> 1 Then
                            If Nada(Campo(CR), False) = False Then


                                Resultado = Resultado + vbCrLf
                            End If
                        End If
                        ' Every field but the last is followed by "|". After the first field it
                        ' stays on the same line; after middle fields it sits on its own line,
                        ' indented Nivel + 1 tabs. Replace(Space(n), " ", vbTab) builds a run of n
                        ' tabs.
                        If CR <> UBound(Campo) Then
                            If CR <> 1 Then
                                If Sangra2 = True Then
                                    Resultado = Resultado + Replace(Space(Nivel + 1), " ", vbTab, 1, -1, CompareMethod.Binary) + Sangrado_Acciones(Campo(CR), Nivel + 1)
                                Else
                                    Resultado = Resultado + Sangrado_Acciones(Campo(CR), Nivel + 1)
                                End If
                            Else
                                Resultado = Resultado + Sangrado_Acciones(Campo(CR), Nivel + 1)
                            End If
                            If CR <> 1 Then
                                If Sangra2 = True Then
                                    Resultado = Resultado + vbCrLf
                                End If
                                Resultado = Resultado + Replace(Space(Nivel + 1), " ", vbTab, 1, -1, CompareMethod.Binary) + "|"
                            Else
                                Resultado = Resultado + "|"
                            End If
                        Else
                            ' The last field has no separator after it, and an empty single-part
                            ' last field adds nothing.
                            If CR = 1 Then
                                Resultado = Resultado + Sangrado_Acciones(Campo(CR), Nivel + 1)
                            Else
                                If Sangra2 = True Then
                                    If Nada(Campo(CR), False) = False Then
                                        Resultado = Resultado + Replace(Space(Nivel + 1), " ", vbTab, 1, -1, CompareMethod.Binary) + Sangrado_Acciones(Campo(CR), Nivel + 1)
                                    End If
                                Else
                                    Resultado = Resultado + Sangrado_Acciones(Campo(CR), Nivel + 1)
                                End If
                            End If
                        End If
                    Next
                    ' Sangra2 now describes only the last field. Take Nivel 0 and three
                    ' single-part fields A, B and C that come back unchanged. The loop gives "A|",
                    ' then tab B, then tab "|", then tab C, each on a new line, and the wrap puts
                    ' ")" alone at column 0.
                    If Sangra = True Then
                        If Sangra2 = True Then


                            If Nada(Campo(UBound(Campo)), False) = True Then
                                Resultado = "(" + Resultado + ")"
                            Else
                                Resultado = "(" + Resultado + vbCrLf + Replace(Space(Nivel), " ", vbTab) + ")"

                            End If
                        Else

                            ' A multi-part last field already ends with a line break, so only
                            ' Nivel tabs go before ")".
                            Resultado = "(" + Resultado + Replace(Space(Nivel), " ", vbTab) + ")"

                        End If
                    End If

                    Return Resultado
                End If
            End If

        Else

            ' Each part is laid out at the same Nivel, with Nivel tabs before it and a line break
            ' after it. When the input was parenthesized each part is wrapped again, so its
            ' recursive call takes the parenthesized path.
            For I = 1 To UBound(Parte)
                If Sangra Then
                    Resultado = Resultado + Replace(Space(Nivel), " ", vbTab) + Sangrado_Acciones("(" + Parte(I) + ")", Nivel) + vbCrLf
                Else

                    Resultado = Resultado + Replace(Space(Nivel), " ", vbTab) + Sangrado_Acciones(Parte(I), Nivel) + vbCrLf
                End If
            Next
            ' Every [SANGRA] marker gets a line break after it.
            Resultado = Replace(Resultado, "[SANGRA]", "[SANGRA]" + vbCrLf)

            Return Resultado
        End If
    End Function


    ''' <summary>
    ''' Does nothing when no port name is set. OpenSerialPort returns an already open port, and the
    ''' settings are applied to it afterwards. A ParParity other than E, O or N leaves parity as
    ''' opened. The 100 ms ReadTimeout makes ReadChar throw when no byte arrives, and
    ''' Get_Linea_Etiquetadora counts that as one attempt.
    ''' </summary>
    Public Sub Abre_Com1()

        If ParPesajecom = "" Then Exit Sub

        com1 = New System.IO.Ports.SerialPort()
        com1 = My.Computer.Ports.OpenSerialPort(ParPesajecom)
        com1.BaudRate = ParBaudrate
        If ParParity = "E" Then
            com1.Parity = System.IO.Ports.Parity.Even
        End If
        If ParParity = "O" Then
            com1.Parity = System.IO.Ports.Parity.Odd
        End If
        If ParParity = "N" Then
            com1.Parity = System.IO.Ports.Parity.None
        End If


        com1.DataBits = ParDataBits
        com1.StopBits = ParStopBits
        com1.Handshake = System.IO.Ports.Handshake.XOnXOff
        com1.ReadTimeout = 100

    End Sub
    ''' <summary>
    ''' Setting com1 to Nothing makes a second call do nothing and lets Abre_Com1 open the port
    ''' again.
    ''' </summary>
    Public Sub Cierra_Com1()
        If com1 Is Nothing = False Then
            com1.Close()
            com1.Dispose()
            com1 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns its results through the ByRef arguments. Unless ParPesaje is "8" it clears Linea,
    ''' Is_Ok and Msg and returns without touching the port. Leyendo_Peso is True only while the
    ''' read runs.
    ''' </summary>
    Sub Get_Linea_Etiquetadora(ByRef Linea As String, ByRef Is_Ok As Boolean, ByRef Msg As String, ByVal Prueba As String)

        Dim C As String
        Dim Codigo As Integer = 0

        If ParPesaje <> "8" Then
            Linea = ""
            Is_Ok = False
            Msg = ""
            Exit Sub
        End If
        Linea = ""
        Is_Ok = False
        Leyendo_Peso = True
        C = ""

        Dim xTimeout As Integer = 0
        ' The loop ends when more than 10 printable characters are collected and the last read
        ' was CR or LF, or after PESAJETIME reads (100 at least). Shorter lines run on into the
        ' next one.
        Do
            ' Keeps the form responsive between reads, each of which can block for up to the
            ' port's read timeout.
            Application.DoEvents()
            Try
                xTimeout += 1
                Codigo = com1.ReadChar()
            Catch ex As Exception
                Codigo = 0
                If InStr(ex.ToString, "Timeout") Then
                End If
            End Try
            ' Codes below 32, CR and LF among them, are left out of the line.
            If Codigo >= 32 Then C = C + Chr(Codigo)
        Loop Until (Len(C) > 10 And (Codigo = 10 Or Codigo = 13)) Or xTimeout > Math.Max(Valor(ParPesajeComTimeout), 100)

        Linea = Linea + C
        ' In test mode the line is shown for editing, and whatever the user confirms replaces
        ' Linea, including the "Línea Ok>" and "<" wrapper unless removed. Cancelling gives an
        ' empty string.
        If Prueba = "PRUEBA" Then Linea = InputBox("LINEA OK", "LINEA OK", "Línea Ok>" + Linea + "<", -1, -1)
        Leyendo_Peso = False

    End Sub

    ''' <summary>
    ''' Passes Ruta_Acrobat to Abre_Fichero with the ACROBAT key, then uses it as the program to
    ''' start with /p /h and the quoted file. The process handle is closed straight away without
    ''' waiting, Retardo(10) pauses, and True is returned whenever Start does not throw.
    ''' </summary>
    Public Function PrintPDF(ByVal inFile As String) As Boolean

        Dim MyProcess As Process
        Dim Ruta_Acrobat As String = ""
        Abre_Fichero("", "ACROBAT", False, Ruta_Acrobat)
        MyProcess = New Process()
        ' Quoting keeps a path with spaces as one argument. A path that already starts with a
        ' quote is left alone.
        If Mid(inFile, 1, 1) <> """" Then inFile = """" + inFile + """"
        MyProcess.StartInfo.FileName = Ruta_Acrobat 'Acrobat
        MyProcess.StartInfo.Arguments = "/p /h " + inFile
        MyProcess.StartInfo.UseShellExecute = True
        MyProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
        MyProcess.Start()
        MyProcess.Close()
        Retardo(10)
        Return True

    End Function
    ''' <summary>
    ''' Sends a new WebBrowser to a send URI built from a fixed number and message, with spaces
    ''' turned into "+". Any exception is discarded.
    ''' </summary>
    Private Sub Whatsapp4()

        Try
            Dim wb As WebBrowser = New WebBrowser()
            wb.Navigate("whatsapp://send?phone=" + "34600000000" + "&text=" + "hola que tal".Replace(" ", "+") + "")

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Pressing the button starts a stroke at the pointer position.
    ''' </summary>
    Private Sub FirmaPicture_MouseDown(sender As Object, e As MouseEventArgs)
        Firmar_mdown = True
        Firmar_lastx = e.X
        Firmar_lasty = e.Y
    End Sub

    ''' <summary>
    ''' While the button is down, each move draws a 2-pixel black segment from the previous point
    ''' onto Firmar_bit and shows the bitmap. The current point then becomes the start of the next
    ''' segment.
    ''' </summary>
    Private Sub FirmaPicture_MouseMove(sender As Object, e As MouseEventArgs)
        Dim g As Graphics
        Dim p As New Pen(Color.Black, 2)
        g = Graphics.FromImage(Firmar_bit)
        If Firmar_mdown = True Then
            g.DrawLine(p, Firmar_lastx, Firmar_lasty, e.X, e.Y)
            FirmaPicture.Image = Firmar_bit
            Firmar_lastx = e.X
            Firmar_lasty = e.Y
        End If
    End Sub

    Private Sub FirmaPicture_MouseUp(sender As Object, e As MouseEventArgs)
        Firmar_mdown = False
    End Sub

    ''' <summary>
    ''' Writes each non-empty Firma_Linea text in 20-point Times New Roman at x 10, y 10, 40 and 70,
    ''' 30 pixels apart, onto Firmar_bit.
    ''' </summary>
    Private Sub Firmar_Datos()
        Dim g As Graphics
        g = Graphics.FromImage(Firmar_bit)
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        If Firma_Linea1 <> "" Then g.DrawString(Firma_Linea1, New Font("Times New Roman", 20, FontStyle.Regular), New SolidBrush(Color.Black), New Point(10, 10)) 'Primera línea
        If Firma_Linea2 <> "" Then g.DrawString(Firma_Linea2, New Font("Times New Roman", 20, FontStyle.Regular), New SolidBrush(Color.Black), New Point(10, 40))
        If Firma_Linea3 <> "" Then g.DrawString(Firma_Linea3, New Font("Times New Roman", 20, FontStyle.Regular), New SolidBrush(Color.Black), New Point(10, 70))
        FirmaPicture.Image = Firmar_bit
    End Sub


    ''' <summary>
    ''' Makes a white bitmap the size of FirmaPicture the shared Firmar_bit, so later strokes land
    ''' on it, then redraws the text lines.
    ''' </summary>
    Private Sub Firmar_Borrar()
        Dim Limpiar As Bitmap
        Dim g As Graphics
        Limpiar = New Bitmap(FirmaPicture.Size.Width, FirmaPicture.Size.Height) 'Creamos un nuevo mapa de bits (bmp)
        g = Graphics.FromImage(Limpiar)
        g.Clear(Color.White)
        FirmaPicture.Image = Limpiar
        Firmar_bit = FirmaPicture.Image
        Firmar_Datos()
    End Sub

    ''' <summary>
    ''' Deletes any earlier FIRMA.jpg in WsofysPath before the current Firmar_bit is saved.
    ''' </summary>
    Private Sub Firmar_Guardar()
        If Existe_fic(WsofysPath + "\FIRMA.jpg", False) = True Then Kill(WsofysPath + "\FIRMA.jpg")
        ' Unido para este sistema: System.Drawing toma la ruta tal cual ("\" no separa en Linux).
        Firmar_bit.Save(System.IO.Path.Combine(WsofysPath, "FIRMA.jpg"))
    End Sub


End Class
