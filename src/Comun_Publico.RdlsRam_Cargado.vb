' Helpers for locating JPG files, decoding #-escaped symbols, choosing a printer, and loading
' report definitions into the in-memory cache Rdls. Busca_Fotos works through two files in
' WsofysPath: a batch script it writes, and the listing that script produces. RdlsRam_Cargado
' reads a report file and normalises its XML into the 2008 schema shape. It then extracts its page
' settings and calls Recorre_Rdl twice: first to gather tables, fields and SELECT text, then with
' the unreferenced fields to strip. Rdls is used from index 1, and a slot's index is what callers
' receive.
Imports System.IO
Imports MimeKit
Imports MailKit.Net.Smtp
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Gma.QrCodeNet
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports System.Drawing.Printing
Imports System.Math
Imports System.Timers
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports Microsoft.Reporting.WinForms
Imports System.Data.SqlClient

Partial Module Comun_Publico

#Region "Declaraciones"

#End Region

    ''' <summary>
    ''' Returns the full paths of every JPG under AppDrive, one per line of the DIR output, starting
    ''' at index 1; SD(0) stays unset.
    ''' </summary>
    Public Function Busca_Fotos() As String()
        Dim LINEA As String
        Dim SD(0) As String

        ' The DIR command is written to a batch file and run with Shell's wait flag set, so
        ' FOTOS.TXT is complete before it is read.
        FileOpen(1, WsofysPath & "\BUSCAFOTOS.BAT", OpenMode.Output)
        Print(1, "DIR /B/S " & AppDrive & "\*.JPG > " & WsofysPath & "\FOTOS.TXT")
        FileClose(1)

        Shell(WsofysPath & "\BUSCAFOTOS.BAT", AppWinStyle.MaximizedFocus, True)

        ' Appending a space means the listing is never empty, so the read loop always adds at
        ' least one element, a trailing " " line.
        FileOpen(1, WsofysPath & "\FOTOS.TXT", OpenMode.Append)
        Print(1, " ")
        FileClose(1)

        FileOpen(1, WsofysPath & "\FOTOS.TXT", OpenMode.Input)

        While Not EOF(1)

            LINEA = LineInput(1)
            ' The array grows by one per line read, keeping index 0 empty.
            ReDim Preserve SD(UBound(SD) + 1)
            SD(UBound(SD)) = LINEA

        End While

        FileClose(1)

        Return SD

    End Function

    ''' <summary>
    ''' Decodes #x# escape codes back into symbols that the encoded text cannot carry directly, for
    ''' example "A#s#B#a#1#b#" becomes "A'B(1)"; #r# and #_# exist only in lowercase.
    ''' </summary>
    Public Function Traduce_Simbolos(ByVal Tira As String, Optional ByVal Traduce_nl As Boolean = True) As String

        ' Text without any # has no codes, so it is returned untouched.
        If InStr(Tira, "#") = 0 Then
            Return Tira
        End If
        Tira = Replace(Tira, "#r#", "@")
        Tira = Replace(Tira, "#d#", Chr(34))
        Tira = Replace(Tira, "#s#", "'")
        Tira = Replace(Tira, "#_#", "\")
        Tira = Replace(Tira, "#a#", "(")
        Tira = Replace(Tira, "#b#", ")")
        Tira = Replace(Tira, "#p#", "|")
        Tira = Replace(Tira, "#c#", ".")

        Tira = Replace(Tira, "#D#", Chr(34))
        Tira = Replace(Tira, "#S#", "'")
        Tira = Replace(Tira, "#A#", "(")
        Tira = Replace(Tira, "#B#", ")")
        Tira = Replace(Tira, "#P#", "|")
        Tira = Replace(Tira, "#C#", ".")

        ' Line-break codes can be left encoded by passing False, for example "X#nl#Y" then stays
        ' as is.
        If Traduce_nl Then
            Tira = Replace(Tira, "#nl#", vbCrLf)
            Tira = Replace(Tira, "#NL#", vbCrLf)

            Tira = Replace(Tira, "#cr#", vbCr)
            Tira = Replace(Tira, "#CR#", vbCr)
        End If

        Tira = Replace(Tira, "#c#", "!")
        Tira = Replace(Tira, "#C#", "!")

        Return Tira

    End Function

    ''' <summary>
    ''' Offers up to ten installed printers in an InputBox numbered from 1 and returns the chosen
    ''' printer's full name, or "" when the answer is outside 1 to 10.
    ''' </summary>
    Public Function Elije_Impresora() As String
        Dim Opc As String
        Dim num, num_maxi As Short
        Dim NP(10) As String

        Opc = ""
        num_maxi = 0
        For num = 0 To PrinterSettings.InstalledPrinters.Count - 1

            ' Printers beyond the tenth are not offered; NP is filled from index 1 so the typed
            ' number indexes it directly.
            If num <= 9 Then
                num_maxi = num + 1
                NP(num_maxi) = PrinterSettings.InstalledPrinters(num)
                Opc = Opc & "(" & num_maxi & ") " & Mid(Nombre_Fichero(NP(num_maxi)), 1, 20).Trim & " "
            End If
        Next

        Dim txt As String = ""
        txt = InputBox(Opc, "ELECCIÓN DE IMPRESORA", "1")

        ' A number in range but above the printer count (say 7 with three printers) selects an
        ' unfilled NP slot, so the result is Nothing.
        If Valor(txt) >= 1 And Valor(txt) <= 10 Then txt = NP(txt) Else txt = ""

        Elije_Impresora = txt

    End Function

    ''' <summary>
    ''' Returns the Rdls index of the report at Listado, loading and parsing it on first request;
    ''' repeated calls with the same path reuse the cached slot.
    ''' </summary>
    Public Function RdlsRam_Cargado(ByVal Listado As String) As Short
        Dim Posicion, Iq, XF2, XwF2, i As Integer
        Dim XF() As String
        Dim Si_es As Boolean = False
        Dim Str_Campos As String = ""

        If Glo_DesarrolloBraletro Then Vacia_Listados_Ram()

        ' The check is case-sensitive and returns 0, which is never a valid slot because lookups
        ' start at 1.
        If InStr(Listado, ".RPT") > 0 Then
            MsgBox("AVISO: El listado " & Listado & " NO ESTÁ EN FORMATO REPORT BUILDER")
            Return 0
        End If

        For i = 1 To UBound(Rdls)

            ' The lookup compares the whole stored path with the requested one.
            If Rdls(i).FilePath = Listado Then
                Return i

            End If

        Next

        ' A new slot is appended; its index x is also what UBound returns at the end.
        ReDim Preserve Rdls(UBound(Rdls) + 1)
        Dim x As Integer = UBound(Rdls)

        Rdls(x).FilePath = Listado
        Rdls(x).Copias = "1"

        ' The cache key keeps any " #" marker, but the file is opened with it removed.
        Listado = Replace(Listado, " #", "")

        Dim strXml As String
        Try
            Dim objStreamReader As New StreamReader(Listado)

            strXml = objStreamReader.ReadToEnd()
            objStreamReader.Close()
        Catch
            ' On a read failure the new slot is dropped before rethrowing, so Rdls holds no
            ' half-built entry.
            ReDim Preserve Rdls(x - 1)
            Throw
        End Try

        Dim tag_ini, tag_fi, Valor_tag As String

        Dim Etiqueta As String = ""
        ' Each page setting is taken as the text from the first occurrence of its tag up to the
        ' next "</", for example "<PageHeight>29.7cm</PageHeight>" gives "29.7cm"; a missing tag
        ' yields "".
        For i = 1 To 6

            Select Case i
                Case 1 : Etiqueta = "<PageHeight>"
                Case 2 : Etiqueta = "<PageWidth>"
                Case 3 : Etiqueta = "<TopMargin>"
                Case 4 : Etiqueta = "<BottomMargin>"
                Case 5 : Etiqueta = "<LeftMargin>"
                Case 6 : Etiqueta = "<RightMargin>"
            End Select

            Valor_tag = ""
            Posicion = InStr(strXml, Etiqueta)

            If Posicion > 0 Then
                For Iq = Posicion To Len(strXml)
                    If Mid(strXml, Iq, 2) = "</" Then
                        Valor_tag = Mid(strXml, Posicion + Len(Etiqueta), Iq - (Posicion + Len(Etiqueta)))
                        Exit For
                    End If
                Next

            End If

            XF2 = InStr(Valor_tag, "cm")

            Select Case i
                Case 1
                    Rdls(x).PageHeight = Valor_tag
                    Rdls(x).OriginalPageHeight = Valor_tag

                Case 2
                    Rdls(x).PageWidth = Valor_tag
                Case 3
                    Rdls(x).TopMargin = Valor_tag
                Case 4
                    Rdls(x).BottomMargin = Valor_tag
                Case 5
                    Rdls(x).LeftMargin = Valor_tag
                Case 6
                    Rdls(x).RightMargin = Valor_tag
            End Select

        Next

        Dim Texto_Buscado As String
        Dim Texto_Nuevo As String

        ' Only this exact 2010 header is rewritten to the 2008 namespace; other headers pass
        ' through.
        Texto_Buscado = "<Report xmlns:rd=""http://schemas.microsoft.com/SQLServer/reporting/reportdesigner"" xmlns:cl=""http://schemas.microsoft.com/sqlserver/reporting/2010/01/componentdefinition"" xmlns=""http://schemas.microsoft.com/sqlserver/reporting/2010/01/reportdefinition"">"
        Texto_Nuevo = "<Report xmlns:rd=""http://schemas.microsoft.com/SQLServer/reporting/reportdesigner"" xmlns=""http://schemas.microsoft.com/sqlserver/reporting/2008/01/reportdefinition"">"

        strXml = Replace(strXml, Texto_Buscado, Texto_Nuevo)

        ' Dropping the ReportSections and ReportSection wrappers lifts their contents directly
        ' under Report, matching the 2008 layout.
        Texto_Buscado = "<ReportSections>"
        Texto_Nuevo = ""

        strXml = Replace(strXml, Texto_Buscado, Texto_Nuevo)

        Texto_Buscado = "<ReportSection>"
        Texto_Nuevo = ""

        strXml = Replace(strXml, Texto_Buscado, Texto_Nuevo)

        Texto_Buscado = "</ReportSections>"
        Texto_Nuevo = ""

        strXml = Replace(strXml, Texto_Buscado, Texto_Nuevo)

        Texto_Buscado = "</ReportSection>"
        Texto_Nuevo = ""

        strXml = Replace(strXml, Texto_Buscado, Texto_Nuevo)


        Rdls(x).XmlRdl = New XmlDocument()
        Try
            Rdls(x).XmlRdl.Load(New XmlTextReader(New StringReader(strXml)))
        Catch
            ReDim Preserve Rdls(x - 1)
            Throw
        End Try

        ' The lists restart with only slot 0, so each pass of Recorre_Rdl appends entries from
        ' index 1.
        ReDim Rdls(x).TablasRdl(0)
        ReDim Rdls(x).JoinsRdl(0)
        ReDim Rdls(x).CamposRdl(0)
        ReDim Rdls(x).SelectRdl(0)
        ReDim Rdls(x).ComandTextRdl(0)

        ' For non-XML listings, a first pass with Saber_Tablas_Campos True fills CamposRdl and
        ' SelectRdl; the loops below treat them as parallel, one pair per index.
        If Not Listado_Es_Xml(Listado) Then

            'carga campos, tablas y joins con comillas o como toquen
            Recorre_Rdl(True, Str_Campos, False, "", x)

            Str_Campos = ""
            ' Field lists are kept as ",A,B," so each name can be replaced as a whole with
            ' ",name,".
            For Iq = 1 To UBound(Rdls(x).CamposRdl)
                XF = Get_Campos_Coma(Rdls(x).CamposRdl(Iq))
                For XwF2 = 1 To UBound(XF)

                    If Not XF(XwF2) = "" Then
                        ' A field that is aliased in its SELECT is expanded to its full
                        ' expression.
                        Posicion = InStr(Rdls(x).SelectRdl(Iq), "AS " & XF(XwF2))

                        If Posicion > 0 Then

                            Dim Parentesis As Int16 = 0
                            ' Walks backward from the alias, tracking parenthesis depth, to the
                            ' comma or SELECT that starts the expression at depth 0; for "SELECT
                            ' A.X, SUM(B.Y) AS TOT", ",TOT," becomes ", SUM(B.Y) AS TOT,".
                            For Xi = Posicion To 1 Step -1
                                If Mid(Rdls(x).SelectRdl(Iq), Xi, 1) = ")" Then Parentesis += 1
                                If Mid(Rdls(x).SelectRdl(Iq), Xi, 1) = "(" Then Parentesis -= 1
                                If (Mid(Rdls(x).SelectRdl(Iq), Xi, 6) = "SELECT" Or Mid(Rdls(x).SelectRdl(Iq), Xi, 1) = ",") And Parentesis = 0 Then
                                    Rdls(x).CamposRdl(Iq) = Replace(Rdls(x).CamposRdl(Iq), "," & XF(XwF2) & ",", "," & Mid(Rdls(x).SelectRdl(Iq), Xi + 1, (Posicion - Xi) + 2) & XF(XwF2) & ",", 1)
                                    ' When the expression starts right after SELECT, the copied
                                    ' text begins with "ELECT ", and those leading characters are
                                    ' cut off.
                                    If Not Mid(Rdls(x).CamposRdl(Iq), 1, 7) = ",ELECT " Then
                                        Exit For
                                    Else
                                        Rdls(x).CamposRdl(Iq) = "," & RTrim(Mid(Rdls(x).CamposRdl(Iq), 7, Len(Rdls(x).CamposRdl(Iq))))
                                        Exit For
                                    End If
                                End If

                                'añadido subselect
                                If Mid(Rdls(x).SelectRdl(Iq), Xi, 7) = "(SELECT" And Parentesis = 0 Then
                                    ' An alias on a parenthesised subselect keeps the whole
                                    ' "(SELECT ...) AS " text, opening parenthesis included.
                                    Rdls(x).CamposRdl(Iq) = Replace(Rdls(x).CamposRdl(Iq), "," & XF(XwF2) & ",", "," & Mid(Rdls(x).SelectRdl(Iq), Xi, (Posicion - Xi) + 3) & XF(XwF2) & ",", 1)
                                    If Not Mid(Rdls(x).CamposRdl(Iq), 1, 7) = ",ELECT " Then
                                        Exit For
                                    Else
                                        Rdls(x).CamposRdl(Iq) = "," & RTrim(Mid(Rdls(x).CamposRdl(Iq), 7, Len(Rdls(x).CamposRdl(Iq))))
                                        Exit For
                                    End If
                                End If

                            Next

                        End If


                        ' Fields never used as Fields!name anywhere in the report, in any letter
                        ' case, are removed and gathered into Str_Campos for the second pass.
                        If InStr(UCase(strXml), UCase("Fields!" & XF(XwF2))) = 0 Then
                            Rdls(x).CamposRdl(Iq) = Replace(Rdls(x).CamposRdl(Iq), "," & XF(XwF2) & ",", ",")

                            Str_Campos = Str_Campos & XF(XwF2) & ","

                        End If


                    End If


                Next


            Next

            If Str_Campos <> "" Then Str_Campos = Mid(Str_Campos, 1, Len(Str_Campos) - 1)


            ' Outer commas are trimmed, for example ",A,B," to "A,B", and an emptied list ","
            ' becomes "*".
            For Iq = 1 To UBound(Rdls(x).CamposRdl)
                If Len(Rdls(x).CamposRdl(Iq)) > 1 Then If Mid(Rdls(x).CamposRdl(Iq), Len(Rdls(x).CamposRdl(Iq)), 1) = "," Then Rdls(x).CamposRdl(Iq) = Mid(Rdls(x).CamposRdl(Iq), 1, Len(Rdls(x).CamposRdl(Iq)) - 1)
                If Mid(Rdls(x).CamposRdl(Iq), 1, 1) = "," Then Rdls(x).CamposRdl(Iq) = Mid(Rdls(x).CamposRdl(Iq), 2, Len(Rdls(x).CamposRdl(Iq)))
                If Rdls(x).CamposRdl(Iq) = "" Then Rdls(x).CamposRdl(Iq) = "*"
            Next

        End If

        'los formatea y quita comillas u otras lindezas
        Comm_Par1 = Listado

        ' The second pass gets the gathered unused field names as Campos_A_Quitar.
        Recorre_Rdl(False, Str_Campos, False, "", x)

        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then Rdls(x).XmlRdl.Save("C:\BRALETRO-10\OUT.TXT")

        ' The new slot is the last one, so this equals x.
        Return UBound(Rdls)

    End Function

    ''' <summary>
    ''' Walks each top-level node of the slot's XmlDocument through Recorre_Nodos_Rdl, starting at
    ''' depth 0 with the node's own name.
    ''' </summary>
    Private Sub Recorre_Rdl(ByVal Saber_Tablas_Campos As Boolean, ByVal Campos_A_Quitar As String, ByVal Carga_Formulas As Boolean, ByVal WFormulas As String, ByVal iRdl As Integer)
        Dim child_node As XmlNode
        Dim Campos_Cargar() As String = Nothing

        ' The formula field list is only parsed when Carga_Formulas is set; otherwise Nothing is
        ' passed on.
        If Carga_Formulas Then Campos_Cargar = Get_Campos(WFormulas)

        For Each child_node In Rdls(iRdl).XmlRdl.ChildNodes
            Recorre_Nodos_Rdl(Saber_Tablas_Campos, child_node.Name, child_node, 0, Campos_A_Quitar, Carga_Formulas, Campos_Cargar, iRdl)
        Next child_node

    End Sub

End Module
