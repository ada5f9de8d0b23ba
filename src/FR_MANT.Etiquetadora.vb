' Fills a label-printer template with the rows of Ds_Comun and writes the result to a text file,
' which is then handed to a print batch file or Notepad. For each row, the template file is read
' line by line, every "!D-" marker is replaced with a value from the row (Fila_Comun), and the
' line is written to file number 2. Operacion picks the mode: "F" empties FicheroUnico, "N"
' appends merged rows to FicheroUnico without printing, "I" prints FicheroUnico without merging,
' and "" writes a fresh file beside the template and prints it. A caller can therefore clear with
' "F", append several times with "N" and print once with "I". Fila_Comun and
' Edita_Numeros_Ds_Comun are form-level state that is set here per row and per line and reset
' before printing.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Threading.Thread

Partial Public Class FR_MANT

    ''' <summary>
    ''' NomFic is the template path and may be rewritten several times below. FicheroUnico is the
    ''' shared output for the "F", "N" and "I" modes. Formato_Fijo set to "FIJO" blocks the per-row
    ''' template override.
    ''' </summary>
    Private Sub Etiquetadora(ByVal NomFic As String, ByVal FicheroUnico As String, ByVal Operacion As String, ByVal Formato_Fijo As String)

        ' VAL carries the computed expiry dates as strings between the date steps. IMP holds the
        ' per-package quotients.
        Dim Linea_txt, Nom_Fic_ok, NomImpresora, VAL As String
        Dim IMP As Double

        ' Opening for Output and closing at once leaves FicheroUnico as an empty file. No merge or
        ' printing follows.
        If Operacion = "F" Then
            FileOpen(2, FicheroUnico, OpenMode.Output) : FileClose(2)
            Exit Sub
        End If

        ' In "I" mode the whole merge block is skipped, so FicheroUnico is printed exactly as
        ' earlier "N" calls left it.
        If Operacion = "I" Then
            Nom_Fic_ok = FicheroUnico
        Else
            ' The template name can only be overridden when the dataset has exactly one row, has a
            ' FORETIART column and Formato_Fijo is not "FIJO". Only the part of NomFic returned by
            ' Nombre_Fichero is swapped, so the folder is kept.
            If Ds_Comun.Tables.Count > 0 AndAlso Ds_Comun.Tables(0).Rows.Count = 1 AndAlso Ds_Comun.Tables(0).Columns.IndexOf("FORETIART") <> -1 And Formato_Fijo <> "FIJO" Then
                If Not Nada(Ds_Comun.Tables(0).Rows(0).Item("FORETIART")) Then
                    NomFic = Replace(NomFic, Nombre_Fichero(NomFic), Ds_Comun.Tables(0).Rows(0).Item("FORETIART"))

                End If
                ' This is applied after FORETIART, so a TXT1 such as "FORMATOETI=PALET.TXT" wins
                ' and puts "PALET.TXT" in place of the current name part.
                If Mid(Cadena(Ds_Comun.Tables(0).Rows(0).Item("TXT1")), 1, 11) = "FORMATOETI=" Then
                    NomFic = Replace(NomFic, Nombre_Fichero(NomFic), Replace(Ds_Comun.Tables(0).Rows(0).Item("TXT1"), "FORMATOETI=", ""))

                End If
            End If

            ' A missing template is copied from the shared folder under AppDrive into Glo_Path. If
            ' it is not there either, the method warns and returns before any output file is
            ' opened.
            If Not Existe_fic(NomFic) Then
                If Not Existe_fic(AppDrive & "\WSOFYS-7\" & Nombre_Fichero(NomFic), True) Then
                    MsgBox("AVISO: No puede imprimir con este formato de etiqueta") : Exit Sub
                Else
                    FileCopy(AppDrive & "\WSOFYS-7\" & Nombre_Fichero(NomFic), Glo_Path & Nombre_Fichero(NomFic))
                End If
            End If
            ' Outside "N" mode the output name comes from the template by replacing every "TXT"
            ' with "OK", so "ETIQ.TXT" becomes "ETIQ.OK". Any "TXT" in the folder part is replaced
            ' too.
            If Operacion = "N" Then Nom_Fic_ok = FicheroUnico Else Nom_Fic_ok = Replace(NomFic, "TXT", "OK")

            ' A fresh run deletes the previous output. The second existence check catches a failed
            ' Kill, usually a permissions problem, and warns before the file is reopened for
            ' Output.
            If Operacion = "" Then
                If Existe_fic(Nom_Fic_ok) Then Kill(Nom_Fic_ok)
                If Existe_fic(Nom_Fic_ok) Then MsgBox("AVISO: No pudo borrar el fichero " & Nom_Fic_ok & vbNewLine & "Revise los permisos de las carpetas y archivos")
                FileOpen(2, Nom_Fic_ok, OpenMode.Output)
            ElseIf Operacion = "N" Then
                ' Append mode lets successive "N" calls pile up labels for several datasets in one
                ' file.
                FileOpen(2, FicheroUnico, OpenMode.Append)
            End If

            ' The Try has no Catch, so any error still reaches the caller. The Finally only makes
            ' sure file numbers 1 and 2 are released.
            Try
            ' Each row writes one complete copy of the template. A dataset with 3 rows therefore
            ' yields the template text three times in the output.
            For Each Fila_Comun In Ds_Comun.Tables(0).Rows

                ' A language variant is used only if that file exists. With IDIOMA "EN",
                ' "ETIQ.TXT" becomes "ETIQEN.TXT". NomFic keeps the change, so later rows start
                ' from the variant name.
                If Not Nada(Fila_Comun.Item("IDIOMA")) Then
                    If Existe_fic(Replace(NomFic, ".TXT", CStr(Fila_Comun.Item("IDIOMA") & ".TXT"))) Then
                        NomFic = Replace(NomFic, ".TXT", CStr(Fila_Comun.Item("IDIOMA") & ".TXT"))
                    End If
                End If

                ' For one Empresa code, a client-specific template with "C-" plus CLIETI prefixed
                ' to the file name is used when it exists. CLIETI is always read from the first
                ' row, not the current one.
                If Empresa("LORDATEC") And Not Nada(Ds_Comun.Tables(0).Rows(0).Item("CLIETI"), True) Then
                    Dim fic_Final As String = CStr(Path_Fichero(NomFic) & "C-" & Ds_Comun.Tables(0).Rows(0).Item("CLIETI") & Nombre_Fichero(NomFic))
                    If Existe_fic(fic_Final) Then NomFic = fic_Final
                End If

                '20200702
                Depura("Sub Etiquetadora: NomFic=" & NomFic & "   FicheroUnico=" & FicheroUnico & "  Formato_Fijo=" & Formato_Fijo)

                ' The template is reopened for every row, so each row starts reading from its
                ' first line.
                FileOpen(1, NomFic, OpenMode.Input)

                Do While Not EOF(1)
                    Linea_txt = LineInput(1)

                    ' Only a line that is exactly the marker "!D-TXT" is swapped, and it is
                    ' swapped whole for the row's TXT value.
                    If Cadena(Linea_txt) = "!D-TXT" Then Linea_txt = Fila_Comun.Item("TXT")

                    ' The form-level flag is False for lines containing the CANART or NUM markers
                    ' and True for every other line. It is reset to False after the merge.
                    If InStr(Linea_txt, "!D-CANART") Or InStr(Linea_txt, "!D-NUM") Then
                        Edita_Numeros_Ds_Comun = False
                    Else
                        Edita_Numeros_Ds_Comun = True
                    End If

                    '24-04-2013
                    If Empresa("TALTELIO") AndAlso (InStr(Linea_txt, "!D-FECHA") > 0) Then Linea_txt = Replace(Linea_txt, "!D-FECHA", Glo_Hoy)

                    ' Int drops the decimals of LC5ART, so 12.9 prints as 12.
                    If Empresa("LORDATEC") AndAlso (InStr(Linea_txt, "!D-LC5ART") > 0) Then Linea_txt = Replace(Linea_txt, "!D-LC5ART", CStr(Int(Fila_Comun.Item("LC5ART"))))


                    ' When the dataset lacks the "DF5" column, the marker is renamed to the plain
                    ' column name. The later steps then fill it from PESETX or LOT instead of
                    ' leaving the marker in the label.
                    If InStr(Linea_txt, "!D-PESDF5") > 0 Then
                        If Fila_Comun.Table.Columns.IndexOf("PESDF5") = -1 Then Linea_txt = Replace(Linea_txt, "PESDF5", "PESETX")
                    End If

                    If InStr(Linea_txt, "!D-PESOBDF5") > 0 Then
                        If Fila_Comun.Table.Columns.IndexOf("PESOBDF5") = -1 Then Linea_txt = Replace(Linea_txt, "PESOBDF5", "PESETX")
                    End If

                    If InStr(Linea_txt, "!D-LOTDF5") > 0 Then
                        If Fila_Comun.Table.Columns.IndexOf("LOTDF5") = -1 Then Linea_txt = Replace(Linea_txt, "LOTDF5", "LOT")
                    End If

                    If InStr(Linea_txt, "!D-TARADF5") > 0 Then
                        ' A missing TARADF5 column prints a tare of "0".
                        If Fila_Comun.Table.Columns.IndexOf("TARADF5") = -1 Then Linea_txt = Replace(Linea_txt, "!D-TARADF5", "0")
                    End If

                    If InStr(Linea_txt, "!D-TARADF5") > 0 Then
                        If Fila_Comun.Table.Columns.IndexOf("TARADF5") = -1 Then Linea_txt = Replace(Linea_txt, "!D-TARADF5", "0")
                    End If

                    If InStr(Linea_txt, "!D-FECDF1") > 0 Then
                        ' FECDF1 is only filled when the column exists; otherwise the marker stays
                        ' for the generic translation below.
                        If Fila_Comun.Table.Columns.IndexOf("FECDF1") <> -1 Then Linea_txt = Replace(Linea_txt, "!D-FECDF1", mk_fec(Fila_Comun.Item("FECDF1")))
                    End If

                    'caducidad
                    If InStr(Linea_txt, "!D-CADUCIDAD") > 0 Then
                        ' With a FORCADART format set, the row's CAD date is printed in that
                        ' format. The CADART arithmetic is not used in that case.
                        If Not Nada(Fila_Comun.Item("FORCADART")) Then
                            Linea_txt = Replace(Linea_txt, "!D-CADUCIDAD", formato(mk_fec(Fila_Comun.Item("CAD")), "FECHA-" & Fila_Comun.Item("FORCADART")))
                        Else
                            ' Parameter CADUCIDAD "M" or "N" counts CADART in months from Glo_Hoy;
                            ' any other value counts days. For day 15 of month 1 with CADART 6,
                            ' "N" gives day 15 of month 7. "M" moves the result to the day
                            ' Ultimo_dia returns for month 7.
                            If Not Nada(Fila_Comun.Item("CADART"), True) Then
                                If (Par("CADUCIDAD") = "M" Or Par("CADUCIDAD") = "N") Then
                                    'hay que sumar meses
                                    VAL = CDate(Glo_Hoy).AddMonths(Fila_Comun.Item("CADART"))
                                    If Par("CADUCIDAD") = "M" Then VAL = Ultimo_dia(Month(VAL), Year(VAL)) & "/" & Month(VAL) & "/" & Year(VAL)
                                    VAL = mk_fec(VAL)
                                    Linea_txt = Replace(Linea_txt, "!D-CADUCIDAD", VAL)
                                Else
                                    ' In days mode, one Empresa code prints the row's CAD as it
                                    ' stands when it is a date, instead of computing from today.
                                    If Empresa("LORDATEC") And IsDate(Fila_Comun.Item("CAD")) Then
                                        Linea_txt = Replace(Linea_txt, "!D-CADUCIDAD", CStr(Fila_Comun.Item("CAD")))
                                    Else
                                        Linea_txt = Replace(Linea_txt, "!D-CADUCIDAD", CStr(CDate(Glo_Hoy).AddDays(Fila_Comun.Item("CADART"))))
                                    End If

                                End If
                            Else
                                ' An empty CADART means no shelf life, so today's date is printed.
                                Linea_txt = Replace(Linea_txt, "!D-CADUCIDAD", Glo_Hoy)
                            End If
                        End If
                    End If

                    'cad cfa
                    If InStr(Linea_txt, "!D-CADUCICFA") > 0 Then
                        ' The CFA date is the base here instead of today. In month mode, a valid
                        ' CAD is printed unchanged only when FECCFA is missing. When neither
                        ' FECCFA nor CAD is a date, the user is warned and today is used.
                        If Not Nada(Fila_Comun.Item("CADART"), True) Then
                            If Par("CADUCIDAD") = "M" Or Par("CADUCIDAD") = "N" Then
                                'hay que sumar meses
                                If IsDate(Fila_Comun.Item("FECCFA")) Or Not IsDate(Fila_Comun.Item("CAD")) Then
                                    If IsDate(Fila_Comun.Item("FECCFA")) Then
                                        VAL = CDate(Fila_Comun.Item("FECCFA")).AddMonths(Fila_Comun.Item("CADART"))
                                    Else
                                        MsgBox("AVISO: No se encontró el CFA (parte de elaboración) correspondiente" & vbNewLine & "Se usará la fecha de hoy como elaboración", MsgBoxStyle.Critical)
                                        VAL = CDate(Glo_Hoy).AddMonths(Fila_Comun.Item("CADART"))
                                    End If
                                    If Par("CADUCIDAD") = "M" Then VAL = Ultimo_dia(Month(VAL), Year(VAL)) & "/" & Month(VAL) & "/" & Year(VAL)
                                    VAL = mk_fec(VAL)
                                Else
                                    VAL = CStr(Fila_Comun.Item("CAD"))
                                End If
                                Linea_txt = Replace(Linea_txt, "!D-CADUCICFA", VAL)
                            Else
                                ' In days mode the fallbacks run in order: FECCFA plus CADART
                                ' days, then the row's CAD, then today plus CADART with a warning.
                                If IsDate(Fila_Comun.Item("FECCFA")) Then
                                    Linea_txt = Replace(Linea_txt, "!D-CADUCICFA", CStr(CDate(Fila_Comun.Item("FECCFA")).AddDays(Fila_Comun.Item("CADART"))))
                                Else
                                    If IsDate(Fila_Comun.Item("CAD")) Then
                                        Linea_txt = Replace(Linea_txt, "!D-CADUCICFA", CStr(Fila_Comun.Item("CAD")))
                                    Else
                                        MsgBox("AVISO: No se encontró el CFA (parte de elaboración) correspondiente" & vbNewLine & "Se usará la fecha de hoy como elaboración", MsgBoxStyle.Critical)
                                        Linea_txt = Replace(Linea_txt, "!D-CADUCICFA", CStr(CDate(Glo_Hoy).AddDays(Fila_Comun.Item("CADART"))))
                                    End If
                                End If
                            End If
                        Else
                            ' Without CADART, the CFA date itself is printed, or today's date
                            ' after a warning.
                            If IsDate(Fila_Comun.Item("FECCFA")) Then
                                Linea_txt = Replace(Linea_txt, "!D-CADUCICFA", CStr(Fila_Comun.Item("FECCFA")))
                            Else
                                MsgBox("AVISO: No se encontró el CFA (parte de elaboración) correspondiente" & vbNewLine & "Se usará la fecha de hoy como elaboración", MsgBoxStyle.Critical)
                                Linea_txt = Replace(Linea_txt, "!D-CADUCICFA", CStr(CDate(Glo_Hoy).AddDays(Fila_Comun.Item("CADART"))))
                            End If
                        End If
                    End If

                    ' This prints the expiry date less 45 days. In days mode CADART 100 gives
                    ' Glo_Hoy plus 55 days. In month mode the months are added first and 45 days
                    ' are then taken off, with no month-end step even under "M".
                    If InStr(Linea_txt, "!D-CAD45") > 0 Then
                        If Not Nada(Fila_Comun.Item("CADART"), True) Then
                            If Par("CADUCIDAD") = "M" Or Par("CADUCIDAD") = "N" Then
                                'hay que sumar meses
                                VAL = CDate(Glo_Hoy).AddMonths(Fila_Comun.Item("CADART"))
                                VAL = CDate(VAL).AddDays(-45)
                                VAL = mk_fec(VAL)
                                Linea_txt = Replace(Linea_txt, "!D-CAD45", VAL)
                            Else
                                Linea_txt = Replace(Linea_txt, "!D-CAD45", CStr(CDate(Glo_Hoy).AddDays(Fila_Comun.Item("CADART") - 45)))
                            End If

                        Else
                            Linea_txt = Replace(Linea_txt, "!D-CAD45", Glo_Hoy)
                        End If
                    End If

                    '2012
                    If InStr(Linea_txt, "!D-CANLOTETX4") > 0 Then Linea_txt = Replace(Linea_txt, "!D-CANLOTETX4", formato(Int(Valor(Cadena(Fila_Comun.Item("CANLOTETX")))), "0000", 4))
                    ' Int runs before padding, so CANART 12.7 becomes 12 and prints as "0012".
                    If InStr(Linea_txt, "!D-CANART4") > 0 Then Linea_txt = Replace(Linea_txt, "!D-CANART4", formato(Int(Valor(Cadena(Fila_Comun.Item("CANART")))), "0000", 4))

                    ' Only the first 12 characters of EANART are kept.
                    If InStr(Linea_txt, "!D-EANART12") > 0 Then Linea_txt = Replace(Linea_txt, "!D-EANART12", Mid(Cadena(Fila_Comun.Item("EANART")), 1, 12))
                    If InStr(Linea_txt, "!D-EANART12") > 0 Then Linea_txt = Replace(Linea_txt, "!D-EANART12", Mid(Cadena(Fila_Comun.Item("EANART")), 1, 12))

                    ' Only characters 10 and 11 of the lot are taken, so "ABCDEFGHIJKL" gives
                    ' "JK".
                    If InStr(Linea_txt, "!D-LOTE1011") > 0 Then Linea_txt = Replace(Linea_txt, "!D-LOTE1011", Mid(Cadena(Fila_Comun.Item("LOT")), 10, 2))
                    ' DESART is split over two markers: characters 1–50 here and 51–100 on the
                    ' next line. Together they print a long description on two label lines.
                    If InStr(Linea_txt, "!D-DESART50") > 0 Then Linea_txt = Replace(Linea_txt, "!D-DESART50", Mid(Cadena(Fila_Comun.Item("DESART")), 1, 50))
                    If InStr(Linea_txt, "!D-DESART51") > 0 Then Linea_txt = Replace(Linea_txt, "!D-DESART51", Mid(Cadena(Fila_Comun.Item("DESART")), 51, 50))
                    ' The product code is printed with a leading "P".
                    If InStr(Linea_txt, "!D-PROART") > 0 Then Linea_txt = Replace(Linea_txt, "!D-PROART", "P" & Cadena(Fila_Comun.Item("PROART")))
                    '16-02-2007
                    If InStr(Linea_txt, "!D-PESOSIN") > 0 Then Linea_txt = Replace(Linea_txt, "!D-PESOSIN", mk_edit("N", Valor(Fila_Comun.Item("PESETX"))))

                    '26-09-2019
                    If InStr(Linea_txt, "!D-PESETX") > 0 Then Linea_txt = Replace(Linea_txt, "!D-PESETX", mk_edit("8", Valor(Fila_Comun.Item("PESETX"))))

                    ' "!D-PESOB" is a prefix of "!D-PESOBDF5", so lines that still hold the DF5
                    ' marker are excluded to keep that marker intact.
                    If InStr(Linea_txt, "!D-PESOB") > 0 And InStr(Linea_txt, "!D-PESOBDF5") = 0 Then Linea_txt = Replace(Linea_txt, "!D-PESOB", mk_edit("8", Valor(Fila_Comun.Item("PESOB"))))

                    ' Volume uses the same mk_edit "8" editing as the weights.
                    If InStr(Linea_txt, "!D-VOLUMEN") > 0 Then Linea_txt = Replace(Linea_txt, "!D-VOLUMEN", mk_edit("8", Valor(Fila_Comun.Item("VOLUMEN"))))
                    '26-04-2005
                    If InStr(Linea_txt, "!D-CANLOTETXN") > 0 Then Linea_txt = Replace(Linea_txt, "!D-CANLOTETXN", Int(Valor(Cadena(Fila_Comun.Item("CANLOTETX")))))

                    'OF_PV-BULTO
                    If InStr(Linea_txt, "!D-BULTO") > 0 Then Linea_txt = Replace(Linea_txt, "!D-BULTO", Int(Valor(Cadena(Fila_Comun.Item("BULTO")))))
                    ' Package counts are printed as whole numbers through Int.
                    If InStr(Linea_txt, "!D-NBUETI") > 0 Then Linea_txt = Replace(Linea_txt, "!D-NBUETI", Int(Valor(Cadena(Fila_Comun.Item("NBUETI")))))

                    ' The three dimensions share the mk_edit "8" editing.
                    If InStr(Linea_txt, "!D-DIXARA") > 0 Then Linea_txt = Replace(Linea_txt, "!D-DIXARA", mk_edit("8", Valor(Fila_Comun.Item("DIXARA"))))
                    If InStr(Linea_txt, "!D-DIYARA") > 0 Then Linea_txt = Replace(Linea_txt, "!D-DIYARA", mk_edit("8", Valor(Fila_Comun.Item("DIYARA"))))
                    If InStr(Linea_txt, "!D-DIZARA") > 0 Then Linea_txt = Replace(Linea_txt, "!D-DIZARA", mk_edit("8", Valor(Fila_Comun.Item("DIZARA"))))
                    ' If the column is missing, a message is shown and the marker stays in the
                    ' line, which is still printed.
                    If InStr(Linea_txt, "!D-A_BULIARA") > 0 Then
                        If Ds_Comun.Tables(0).Columns.IndexOf("A_BULIARA") = -1 Then
                            MsgBox("Error al procesar " & vbNewLine & Linea_txt & vbNewLine & " No existe el dato")
                        Else
                            Linea_txt = Replace(Linea_txt, "!D-A_BULIARA", Int(Valor(Fila_Comun.Item("A_BULIARA"))))
                        End If
                    End If
                    ' A missing A_PESIARA column is handled the same way: a message is shown and
                    ' the marker is left in place.
                    If InStr(Linea_txt, "!D-A_PESIARA") > 0 Then
                        If Ds_Comun.Tables(0).Columns.IndexOf("A_PESIARA") = -1 Then
                            MsgBox("Error al procesar " & vbNewLine & Linea_txt & vbNewLine & " No existe el dato")
                        Else
                            Linea_txt = Replace(Linea_txt, "!D-A_PESIARA", mk_edit("8", Valor(Fila_Comun.Item("A_PESIARA"))))
                        End If
                    End If

                    ' Weight per package is A_PESIARA / A_BULIARA, so 120 and 8 print 15. When
                    ' either value is 0 the result is 0, which avoids a division by zero.
                    If InStr(Linea_txt, "!D-KGBULIARA") > 0 Then
                        If Ds_Comun.Tables(0).Columns.IndexOf("A_BULIARA") = -1 Or Ds_Comun.Tables(0).Columns.IndexOf("A_PESIARA") = -1 Then
                            MsgBox("Error al procesar " & vbNewLine & Linea_txt & vbNewLine & " No existe el dato")
                        Else
                            If Fila_Comun.Item("A_PESIARA") <> 0 And Fila_Comun.Item("A_BULIARA") <> 0 Then
                                IMP = Valor(Fila_Comun.Item("A_PESIARA")) / Valor(Fila_Comun.Item("A_BULIARA"))
                            Else
                                IMP = 0
                            End If
                            Linea_txt = Replace(Linea_txt, "!D-KGBULIARA", mk_edit("8", Valor(IMP)))
                        End If
                    End If

                    ' Units per package is F_CANIARA / A_BULIARA, so 50 and 4 print 12.5, again
                    ' with 0 when either value is 0.
                    If InStr(Linea_txt, "!D-UDBULIARA") > 0 Then
                        If Ds_Comun.Tables(0).Columns.IndexOf("A_BULIARA") = -1 Or Ds_Comun.Tables(0).Columns.IndexOf("F_CANIARA") = -1 Then
                            MsgBox("Error al procesar " & vbNewLine & Linea_txt & vbNewLine & " No existe el dato")
                        Else
                            If Fila_Comun.Item("F_CANIARA") <> 0 And Fila_Comun.Item("A_BULIARA") <> 0 Then
                                IMP = Valor(Fila_Comun.Item("F_CANIARA")) / Valor(Fila_Comun.Item("A_BULIARA"))
                            Else
                                IMP = 0
                            End If
                            Linea_txt = Replace(Linea_txt, "!D-UDBULIARA", mk_edit("8", Valor(IMP)))
                        End If
                    End If

                    'en enero 2020
                    If InStr(Linea_txt, "!D-VD2") > 0 Then Linea_txt = Replace(Linea_txt, "!D-VD2", Int(Valor(Cadena(Fila_Comun.Item("VD2")))))

                    ' A whole PESCANLOT prints with no decimals, so 25 prints "25". A fractional
                    ' value such as 25.5 goes through mk_edit "8" with False.
                    If InStr(Linea_txt, "!D-PESCANLOT") > 0 Then
                        If Int(Valor(Cadena(Fila_Comun.Item("PESCANLOT")))) = Valor(Cadena(Fila_Comun.Item("PESCANLOT"))) Then
                            Linea_txt = Replace(Linea_txt, "!D-PESCANLOT", Int(Valor(Cadena(Fila_Comun.Item("PESCANLOT")))))
                        Else
                            Linea_txt = Replace(Linea_txt, "!D-PESCANLOT", mk_edit("8", Valor(Cadena(Fila_Comun.Item("PESCANLOT"))), False))
                        End If
                    End If

                    ' The location prints as its integer part.
                    If InStr(Linea_txt, "!D-UBI") > 0 Then Linea_txt = Replace(Linea_txt, "!D-UBI", Int(Valor(Cadena(Fila_Comun.Item("UBI")))))
                    '16-02-2007
                    If InStr(Linea_txt, "!D-HOYLOT") > 0 Then Linea_txt = Replace(Linea_txt, "!D-HOYLOT", formato(Glo_Hoy, "ddmmyy") & Cadena(Fila_Comun.Item("LOT")))
                    ' This must run after the Empresa-specific FECHA step above. That step may
                    ' already have put today's date into the line.
                    If InStr(Linea_txt, "!D-FECHA") > 0 Then Linea_txt = Replace(Linea_txt, "!D-FECHA", mk_fec(Fila_Comun.Item("FECHA")))
                    ' "!D-CAD" is a prefix of CADUCIDAD, CADUCICFA and CAD45. Those markers are
                    ' resolved earlier, and this step must stay after them or it would corrupt
                    ' them.
                    If InStr(Linea_txt, "!D-CAD") > 0 Then Linea_txt = Replace(Linea_txt, "!D-CAD", mk_fec(Fila_Comun.Item("CAD")))

                    ' "!D-LOTPROARA" is translated before the shorter "!D-LOTPRO" is blanked. The
                    ' blanking only happens when no LOTPRO column exists. Every line then passes
                    ' through Traduce_Campos.
                    If InStr(Linea_txt, "!D-LOTPROARA") > 0 Then Linea_txt = Traduce_Campos(Linea_txt)
                    If InStr(Linea_txt, "!D-LOTPRO") > 0 Then If Ds_Comun.Tables(0).Columns.IndexOf("LOTPRO") = -1 Then Linea_txt = Replace(Linea_txt, "!D-LOTPRO", "")
                    Linea_txt = Traduce_Campos(Linea_txt)

                    ' Lines carrying <b> or </b> tags are rewritten by the routine on the next
                    ' line before being written.
                    If InStr(Linea_txt, "<b>") > 0 Or InStr(Linea_txt, "</b>") > 0 Then
                        Linea_txt = Separa_Negrita_Godex(Linea_txt)
                    End If

                    ' Each finished line goes to file number 2. In "N" mode this is FicheroUnico;
                    ' otherwise it is the .OK file.
                    PrintLine(2, Linea_txt)
                Loop

                '06/11/2020

                FileClose(1)
            Next
            ' The output is closed only after all rows; a failure mid-loop closes both files below.
            FileClose(2)
            Finally
                ' These closes also run after the normal close above.
                FileClose(1)
                FileClose(2)
            End Try

        End If

        ' The flag and the row reference are cleared so later code does not see the last merged
        ' row. This reset also runs in "I" mode.
        Edita_Numeros_Ds_Comun = False
        Fila_Comun = Nothing

        '07/02/2016
        If Operacion <> "N" Then
            ' Printing happens in every mode except "N", and only when table 0 has rows, including
            ' in "I" mode.
            If Ds_Comun.Tables(0).Rows.Count > 0 Then
                ' In development the file opens in Notepad instead of printing, except for
                ' TELLATEC.
                If Glo_Desarrollo And Not Empresa("TELLATEC") Then
                    Shell("NOTEPAD " & Nom_Fic_ok, AppWinStyle.MaximizedFocus)
                Else
                    ' When the IMPETIBAT parameter is set, it is translated by Traduce_Parametros
                    ' and run with the output path as its argument. A value containing "NOTEPAD"
                    ' runs in a visible window. Anything else must exist as a file and runs
                    ' hidden.
                    If Par("IMPETIBAT") <> "" Then
                        NomImpresora = Traduce_Parametros(Par("IMPETIBAT"))
                        If InStr(NomImpresora, "NOTEPAD") > 0 Then
                            Shell(NomImpresora & " " & Nom_Fic_ok, AppWinStyle.MaximizedFocus)
                        ElseIf Not Existe_fic(NomImpresora) Then
                            MsgBox("AVISO: No existe el fichero " & NomImpresora)
                        Else
                            Depura("IMPRESIÓN ETIQUETAS:" & NomImpresora & " " & Nom_Fic_ok)
                            Shell(NomImpresora & " " & Nom_Fic_ok, AppWinStyle.Hide)
                        End If
                    Else
                        ' Without IMPETIBAT, IMPRIME.BAT in Glo_Path is tried first. Next, when
                        ' the output name contains "ETIQE", IMPRIME2.BAT in the shared folder is
                        ' used. Otherwise IMPRIME.BAT in the shared folder is used.
                        NomImpresora = Glo_Path & "IMPRIME.BAT"
                        If Existe_fic(NomImpresora) Then
                            If InStr(NomImpresora, "NOTEPAD") > 0 Then
                                Shell(NomImpresora & " " & Nom_Fic_ok, AppWinStyle.MaximizedFocus)
                            Else
                                Depura("IMPRESIÓN ETIQUETAS:" & NomImpresora & " " & Nom_Fic_ok)
                                Shell(NomImpresora & " " & Nom_Fic_ok, AppWinStyle.Hide)
                            End If
                        ElseIf InStr(Nom_Fic_ok, "ETIQE") > 0 Then
                            ' Outputs whose name contains "ETIQE" use this second batch file.
                            NomImpresora = AppDrive & "\WSOFYS-7\IMPRIME2.BAT"
                            If Not Existe_fic(NomImpresora) Then
                                MsgBox("AVISO: No existe el fichero " & NomImpresora)
                            Else
                                Depura("IMPRESIÓN ETIQUETAS:" & NomImpresora & " " & Nom_Fic_ok)
                                Shell(NomImpresora & " " & Nom_Fic_ok, AppWinStyle.Hide)
                            End If
                        Else '19/06/2017
                            ' This is the last fallback. If the file is missing, the user is
                            ' warned and nothing is printed.
                            NomImpresora = AppDrive & "\WSOFYS-7\IMPRIME.BAT"
                            If Not Existe_fic(NomImpresora) Then
                                MsgBox("AVISO: No existe el fichero " & NomImpresora)
                            Else
                                Depura("IMPRESIÓN ETIQUETAS:" & NomImpresora & " " & Nom_Fic_ok)
                                Shell(NomImpresora & " " & Nom_Fic_ok, AppWinStyle.Hide)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' FileLen raises an error when Nom_Fic_ok does not exist, so a missing output file ends
        ' the method with an error.
        FileLen(Nom_Fic_ok)

    End Sub

End Class
