' Turns open PED order lines into ALB documents for a range of clients, Die codes, dates and
' models, optionally narrowed by series and agents. A per-client summary from Version7 comes
' first: blocked clients are reported and skipped, and clients with a positive TOTL55 are
' collected into a pipe-separated code list, either automatically (Seleccion "M" or "P") or after
' a Yes answer. Two passes over models follow. The first joins DORTC rows and applies the
' Seleccion filters. The second takes INVMODE = 'N' models from the order lines alone. Each
' accepted line passes its 20 per-size quantities to Enlace_Parcial_Tyc and then Graba_Docu_Tyc,
' and the ALB numbers read before and after the run bound the range that is printed.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports System.Data.OleDb
Imports System.Management
Imports System.IO.Ports

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ruptura is forwarded unchanged to every Enlace_Parcial_Tyc call. Seleccion "M" and "P" skip
    ''' all prompts and add the extra document checks below; any other value asks per client and
    ''' skips those checks.
    ''' </summary>
    Private Sub Genera_Albaranes_Tyc(ByVal CliIni As String, ByVal CliFin As String, ByVal DieIni As String, ByVal DieFin As String, ByVal FeeIni As String, ByVal FeeFin As String, ByVal ModIni As String, ByVal ModFin As String, ByVal Series As String, Agentes As String, ByVal Ruptura As String, ByVal Seleccion As String)

        Dim Ds As DataSet
        Dim Sql As String
        Dim Ok As Boolean
        Dim Ds1 As DataSet
        Dim NumMac As Integer
        Dim Cabeceras As String
        Dim Wher As String
        Dim Dr As DataRow
        Dim Dr1 As DataRow
        ' Only slots 1 to 20 are passed on; slot 0 is never used. The slots are refilled for each
        ' accepted line before the call.
        Dim Tallas(20) As Integer
        Dim Lineas_Generadas As Integer
        ' Read after generation; together with NumMac it bounds the ALB numbers printed at the
        ' end.
        Dim NumUltimo As Integer
        Dim Aviso As Boolean

        'Vemos los clientes de la seleción que tienen stock

        'CLIL55        NOMCLI        ARTL55        DESART        COLL55        DESCOLI       TALL55        TOTL55
        Comun_Publico.Ds_Comun = Version7.Resumen_Documentos_Tallas_Colores_Cli("PED", "", "", "", "ZZZ", "0", "9999999", "01/01/1900", "31/12/2075", FeeIni, FeeFin, CliIni, CliFin, DieIni, DieFin, ModIni, ModFin, "", "ZZZZ", 0, 99999, 0, 99999, 0, 9999, "S", "2", "", "", "", "ZZZZZZ", "C", Series, Agentes, "", "", "", "", "", "", "", "", "", "", "", "", "", 1)

        Dim Bloqueado As Boolean
        Dim Codigo As String

        ' Codigo collects accepted client codes as "A|B|C", the list form that Construct receives
        ' below.
        Codigo = ""

        For Each Dr In Comun_Publico.Ds_Comun.Tables(0).Rows

            ' Each summary row is one client; blocked clients (BLQCLI = "S") only get a message
            ' and are never added to Codigo.
            Sql = "SELECT BLQCLI, NOMCLI, AVICLI FROM CLI WHERE CODCLI = " & Dr("CLIL55")
            Ds = Datos.Sel(Sql, "", "", False, False, "", "", False)
            If (Ds.Tables(0).Rows(0).Item("BLQCLI") = "S") Then
                MsgBox("Cliente " & Dr("CLIL55") & " " & Ds.Tables(0).Rows(0).Item("NOMCLI") & " bloqueado " & vbCr & "" & Ds.Tables(0).Rows(0).Item("AVICLI"))
            Else
                ' Clients with no positive TOTL55 total are ignored silently.
                If Dr("TOTL55") > 0 Then
                    Ds = Datos.Get_Cli(Bloqueado, Dr("CLIL55"), "*", False)
                    ' The AVICLI warning is shown only in interactive mode; in modes "M" and "P"
                    ' it is suppressed along with the confirmation prompt.
                    If Not Nada(Ds.Tables(0).Rows(0).Item("AVICLI"), False) Then
                        If Seleccion <> "M" And Seleccion <> "P" Then
                            MsgBox("AVISO: Cliente " & Dr("CLIL55") & ":" & Trim(Ds.Tables(0).Rows(0).Item("NOMCLI")) & vbCrLf & Ds.Tables(0).Rows(0).Item("AVICLI"))
                        End If
                    End If

                    Aviso = False
                    ' Aviso means "serve this client": it is set outright in modes "M" and "P",
                    ' otherwise only by a Yes to the prompt.
                    If Seleccion = "M" Or Seleccion = "P" Then
                        Aviso = True
                    End If

                    If Not Aviso Then
                        If MsgBoxResult.Yes = MsgBox("Cliente " & Dr("CLIL55") & ":" & Trim(Ds.Tables(0).Rows(0).Item("NOMCLI")) & "  tiene " & Dr("TOTL55") & " prendas para servir. ¿Desea servirlos?", MsgBoxStyle.YesNo) Then Aviso = True
                    End If

                    If (Aviso) Then
                        Codigo = Codigo & Dr("CLIL55") & "|"
                    End If
                End If
            End If
        Next

        ' Strips the trailing separator, e.g. "12|15|" becomes "12|15".
        If Len(Codigo) > 1 Then
            Codigo = Mid(Codigo, 1, Len(Codigo) - 1) 'Quitamos la ultima |
        End If

        ' A nonzero length converts to True, so when no client was accepted nothing is generated
        ' and no message is shown.
        If Len(Codigo) Then

            'Vaciamos Arena 
            Rarena()

            Cabeceras = ""
            ' Ranges are passed as "Ini:Fin" and lists as pipe-separated values; comma lists in
            ' Series and Agentes are converted to pipes first. The result is appended after the
            ' fixed conditions of the model query.
            Cabeceras = Cabeceras & Construct(Codigo, "CLICDCTC", "N", False)
            Cabeceras = Cabeceras & Construct(DieIni & ":" & DieFin, "DIECDCTC", "N", False)
            Cabeceras = Cabeceras & Construct(FeeIni & ":" & FeeFin, "FEECDCTC", "F", False)
            Cabeceras = Cabeceras & Construct(ModIni & ":" & ModFin, "CODMODE", "A", False)
            If Not Nada(Series, False) Then
                Cabeceras = Cabeceras & Construct(Replace(Series, ",", "|"), "CSEMODE", "A", False)
            End If

            If Not Nada(Agentes, False) Then
                Cabeceras = Cabeceras & Construct(Replace(Agentes, ",", "|"), "AGECDCTC", "N", False)
            End If

            ' Lists each model once that has open PED lines joined to DORTC rows and matching the
            ' filters; each model is then processed separately.
            Sql = "SELECT DISTINCT CODMODE, DESMODE FROM CDCTC, DDCTC, DORTC, MODE WHERE ESTCDCTC < 'X' AND DOCCDCTC = 'PED' AND DOCCDCTC = DOCDDCTC AND TIPCDCTC = TIPDDCTC AND SERCDCTC = SERDDCTC AND NUMCDCTC = NUMDDCTC AND DOCPDORTC = DOCDDCTC AND TIPPDORTC = TIPDDCTC AND NUMPDORTC = NUMDDCTC AND LINPDORTC = LINDDCTC AND MODDDCTC = CODMODE " & Cabeceras
            Ds1 = Datos.Sel(Sql, "", "", False, False, "", "", False)

            Rnormal()

            ' Taken before any line is generated. For example, with a current maximum of 120,
            ' NumMac is 121, and if the series ends at 125, numbers 121 to 125 are printed.
            NumMac = Datos.Max_Campo("CDCTC", "NUMCDCTC", "DOCCDCTC = 'ALB' AND SERCDCTC = '" & Replace(Par("SER"), "'", "''") & "'", "") + 1

            Lineas_Generadas = 0

            'Mostramos las cabeceras
            For Each Dr1 In Ds1.Tables(0).Rows

                'Vaciamos Arena 
                Rarena()

                Wher = ""
                ' The per-model filter repeats client, Die and date, fixes MODDDCTC to the current
                ' model, and leaves out the series condition.
                Wher = Wher & Construct(Codigo, "CLICDCTC", "N", False)
                Wher = Wher & Construct(DieIni & ":" & DieFin, "DIECDCTC", "N", False)
                Wher = Wher & Construct(FeeIni & ":" & FeeFin, "FEECDCTC", "F", False)
                Wher = Wher & Construct(Dr1.Item("CODMODE"), "MODDDCTC", "A", False)
                If Not Nada(Agentes, False) Then Wher = Wher & Construct(Replace(Agentes, ",", "|"), "AGECDCTC", "N", False)

                Sql = "SELECT CLICDCTC,DIECDCTC,FPACDCTC,AGECDCTC,COMCDCTC,FEVCDCTC,FEECDCTC,MARMODE,INVMODE,DDCTC.*,DORTC.* FROM CDCTC, DDCTC, DORTC, MODE WHERE ESTCDCTC < 'X' AND DOCCDCTC = DOCDDCTC AND TIPCDCTC = TIPDDCTC AND SERCDCTC = SERDDCTC AND NUMCDCTC = NUMDDCTC AND DOCPDORTC = DOCDDCTC AND TIPPDORTC = TIPDDCTC AND NUMPDORTC = NUMDDCTC AND LINPDORTC = LINDDCTC AND MODDDCTC = CODMODE" & Wher
                Ds = Datos.Sel(Sql, "", "", False, False, "", "", False)

                For Each Dr In Ds.Tables(0).Rows

                    Version7.QuitarNulos(Dr, True, False, "")
                    Dim Servir As Integer = 0

                    ' Quantity pending per size is C minus S when DOCPDORTC is empty and the model
                    ' has INVMODE "N"; otherwise it is F minus S. With C01=5, S01=2 and all other
                    ' sizes zero, Servir is 3.
                    If Comun_Publico.Nada(Dr("DOCPDORTC"), False) And Dr("INVMODE") = "N" Then

                        For Cnt = 1 To Comun_Publico.Max_Tallas
                            Servir = Servir + Dr("C" & Format(Cnt, "00") & "DDCTC") - Dr("S" & Format(Cnt, "00") & "DDCTC")
                        Next

                    Else

                        For Cnt = 1 To Comun_Publico.Max_Tallas
                            Servir = Servir + Dr("F" & Format(Cnt, "00") & "DORTC") - Dr("S" & Format(Cnt, "00") & "DDCTC")
                        Next

                    End If

                    'Si hay algo que servir
                    If Servir > 0 Then

                        Ok = True

                        ' Mode "P" rejects the line if any line of the same document (DOC, TIP,
                        ' SER, NUM) has some size with positive C minus S and an F below that
                        ' amount. A document is therefore served only when F covers every pending
                        ' size on all its lines.
                        If Seleccion = "P" Then
                            If Datos.Sel("SELECT COUNT(*) FROM DDCTC INNER JOIN DORTC ON DOCPDORTC = DOCDDCTC AND TIPPDORTC = TIPDDCTC AND NUMPDORTC = NUMDDCTC AND LINPDORTC = LINDDCTC WHERE DOCDDCTC = '" & Replace(Dr("DOCDDCTC").ToString(), "'", "''") & "' AND TIPDDCTC = '" & Replace(Dr("TIPDDCTC").ToString(), "'", "''") & "' AND SERDDCTC = '" & Replace(Dr("SERDDCTC").ToString(), "'", "''") & "' AND NUMDDCTC = " & Dr("NUMDDCTC") & " AND (F01DORTC < (C01DDCTC - S01DDCTC) AND (C01DDCTC - S01DDCTC) > 0 OR F02DORTC < (C02DDCTC - S02DDCTC) AND (C02DDCTC - S02DDCTC) > 0 OR F03DORTC < (C03DDCTC - S03DDCTC) AND (C03DDCTC - S03DDCTC) > 0 OR F04DORTC < (C04DDCTC - S04DDCTC) AND (C04DDCTC - S04DDCTC) > 0 OR F05DORTC < (C05DDCTC - S05DDCTC) AND (C05DDCTC - S05DDCTC) > 0 OR F06DORTC < (C06DDCTC - S06DDCTC) AND (C06DDCTC - S06DDCTC) > 0 OR F07DORTC < (C07DDCTC - S07DDCTC) AND (C07DDCTC - S07DDCTC) > 0 OR F08DORTC < (C08DDCTC - S08DDCTC) AND (C08DDCTC - S08DDCTC) > 0 OR F09DORTC < (C09DDCTC - S09DDCTC) AND (C09DDCTC - S09DDCTC) > 0 OR F10DORTC < (C10DDCTC - S10DDCTC) AND (C10DDCTC - S10DDCTC) > 0 OR F11DORTC < (C11DDCTC - S11DDCTC) AND (C11DDCTC - S11DDCTC) > 0 OR F12DORTC < (C12DDCTC - S12DDCTC) AND (C12DDCTC - S12DDCTC) > 0 OR F13DORTC < (C13DDCTC - S13DDCTC) AND (C13DDCTC - S13DDCTC) > 0 OR F14DORTC < (C14DDCTC - S14DDCTC) AND (C14DDCTC - S14DDCTC) > 0 OR F15DORTC < (C15DDCTC - S15DDCTC) AND (C15DDCTC - S15DDCTC) > 0 OR F16DORTC < (C16DDCTC - S16DDCTC) AND (C16DDCTC - S16DDCTC) > 0 OR F17DORTC < (C17DDCTC - S17DDCTC) AND (C17DDCTC - S17DDCTC) > 0 OR F18DORTC < (C18DDCTC - S18DDCTC) AND (C18DDCTC - S18DDCTC) > 0 OR F19DORTC < (C19DDCTC - S19DDCTC) AND (C19DDCTC - S19DDCTC) > 0 OR F20DORTC < (C20DDCTC - S20DDCTC) AND (C20DDCTC - S20DDCTC) > 0)", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 0 Then Ok = False
                        End If

                        ' Mode "M" applies the same per-size test, restricted to open PED lines of
                        ' the same document with the same MARMODE.
                        If Seleccion = "M" Then

                            If Not Comun_Publico.Nada(Dr("MARMODE"), False) Then
                                If Datos.Sel("SELECT COUNT(*) FROM VI_CDCTC_DDCTC INNER JOIN DORTC ON DOCPDORTC = DOCDDCTC AND TIPPDORTC = TIPDDCTC AND NUMPDORTC = NUMDDCTC AND LINPDORTC = LINDDCTC INNER JOIN MODE ON MODDDCTC = CODMODE WHERE DOCDDCTC = '" & Replace(Dr("DOCDDCTC").ToString(), "'", "''") & "' AND TIPDDCTC = '" & Replace(Dr("TIPDDCTC").ToString(), "'", "''") & "' AND SERDDCTC = '" & Replace(Dr("SERDDCTC").ToString(), "'", "''") & "' AND NUMDDCTC = " & Dr("NUMDDCTC") & " AND MARMODE = '" & Replace(Dr("MARMODE").ToString(), "'", "''") & "' AND DOCCDCTC = 'PED' AND ESTCDCTC <> 'X' AND (F01DORTC < (C01DDCTC - S01DDCTC) AND (C01DDCTC - S01DDCTC) > 0 OR F02DORTC < (C02DDCTC - S02DDCTC) AND (C02DDCTC - S02DDCTC) > 0 OR F03DORTC < (C03DDCTC - S03DDCTC) AND (C03DDCTC - S03DDCTC) > 0 OR F04DORTC < (C04DDCTC - S04DDCTC) AND (C04DDCTC - S04DDCTC) > 0 OR F05DORTC < (C05DDCTC - S05DDCTC) AND (C05DDCTC - S05DDCTC) > 0 OR F06DORTC < (C06DDCTC - S06DDCTC) AND (C06DDCTC - S06DDCTC) > 0 OR F07DORTC < (C07DDCTC - S07DDCTC) AND (C07DDCTC - S07DDCTC) > 0 OR F08DORTC < (C08DDCTC - S08DDCTC) AND (C08DDCTC - S08DDCTC) > 0 OR F09DORTC < (C09DDCTC - S09DDCTC) AND (C09DDCTC - S09DDCTC) > 0 OR F10DORTC < (C10DDCTC - S10DDCTC) AND (C10DDCTC - S10DDCTC) > 0 OR F11DORTC < (C11DDCTC - S11DDCTC) AND (C11DDCTC - S11DDCTC) > 0 OR F12DORTC < (C12DDCTC - S12DDCTC) AND (C12DDCTC - S12DDCTC) > 0 OR F13DORTC < (C13DDCTC - S13DDCTC) AND (C13DDCTC - S13DDCTC) > 0 OR F14DORTC < (C14DDCTC - S14DDCTC) AND (C14DDCTC - S14DDCTC) > 0 OR F15DORTC < (C15DDCTC - S15DDCTC) AND (C15DDCTC - S15DDCTC) > 0 OR F16DORTC < (C16DDCTC - S16DDCTC) AND (C16DDCTC - S16DDCTC) > 0 OR F17DORTC < (C17DDCTC - S17DDCTC) AND (C17DDCTC - S17DDCTC) > 0 OR F18DORTC < (C18DDCTC - S18DDCTC) AND (C18DDCTC - S18DDCTC) > 0 OR F19DORTC < (C19DDCTC - S19DDCTC) AND (C19DDCTC - S19DDCTC) > 0 OR F20DORTC < (C20DDCTC - S20DDCTC) AND (C20DDCTC - S20DDCTC) > 0)", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 0 Then Ok = False

                            Else

                                ' In mode "M", a line whose model has no MARMODE is never served.
                                Ok = False

                            End If

                        End If

                        If Ok Then

                            ' Lines served from F must match exactly for every size: C must equal
                            ' F minus S. With C01=4 and S01=1, F01=5 passes, while F01=4 gives 3
                            ' and rejects the line.
                            If Not (Comun_Publico.Nada(Dr("DOCPDORTC"), False) And Dr("INVMODE") = "N") Then
                                'Comprobamos el timo de que haya suficiente stock
                                For Cnt = 1 To Comun_Publico.Max_Tallas
                                    If Dr("C" & Format(Cnt, "00") & "DDCTC") <> Dr("F" & Format(Cnt, "00") & "DORTC") - Dr("S" & Format(Cnt, "00") & "DDCTC") Then
                                        Ok = False
                                    End If
                                Next
                            End If

                        End If

                        If Ok Then

                            ' Quantities are taken with the same rule that produced Servir, so the
                            ' sizes sent agree with the total that was tested.
                            If Comun_Publico.Nada(Dr("DOCPDORTC"), False) And Dr("INVMODE") = "N" Then

                                For Cnt = 1 To Comun_Publico.Max_Tallas
                                    Tallas(Cnt) = Dr("C" & Format(Cnt, "00") & "DDCTC") - Dr("S" & Format(Cnt, "00") & "DDCTC")
                                Next

                            Else

                                For Cnt = 1 To Comun_Publico.Max_Tallas
                                    Tallas(Cnt) = Dr("F" & Format(Cnt, "00") & "DORTC") - Dr("S" & Format(Cnt, "00") & "DDCTC")
                                Next

                            End If

                            Lineas_Generadas = Lineas_Generadas + 1

                            ' The generated line and its document write follow each other for
                            ' every accepted order line, so a document can be written more than
                            ' once in one run. "E" and the line's TIP are passed to both calls.
                            Enlace_Parcial_Tyc(Dr("DOCDDCTC"), Dr("TIPDDCTC"), Dr("SERDDCTC"), Dr("NUMDDCTC"), Dr("LINDDCTC"), Dr("CLICDCTC"), Dr("DIECDCTC"), Dr("FPACDCTC"), Dr("AGECDCTC"), Dr("COMCDCTC"), Tallas(1), Tallas(2), Tallas(3), Tallas(4), Tallas(5), Tallas(6), Tallas(7), Tallas(8), Tallas(9), Tallas(10), Tallas(11), Tallas(12), Tallas(13), Tallas(14), Tallas(15), Tallas(16), Tallas(17), Tallas(18), Tallas(19), Tallas(20), False, True, Cadena(Dr("FEVCDCTC")), Ruptura, "E", Dr("TIPDDCTC"))
                            Graba_Docu_Tyc(Dr("DOCDDCTC"), Dr("TIPDDCTC"), Dr("SERDDCTC"), Dr("NUMDDCTC"), "E")
                        End If

                    End If

                Next

                Rnormal()

            Next

            'Los que no tienen stock
            Sql = "SELECT DISTINCT CODMODE, DESMODE FROM CDCTC, DDCTC ,MODE WHERE ESTCDCTC < 'X' AND DOCCDCTC = 'PED' AND DOCCDCTC = DOCDDCTC AND TIPCDCTC = TIPDDCTC AND SERCDCTC = SERDDCTC AND NUMCDCTC = NUMDDCTC AND INVMODE = 'N' AND MODDDCTC = CODMODE " & Cabeceras
            Ds1 = Datos.Sel(Sql, "", "", False, False, "", "", False)

            Rnormal()

            'Mostramos las cabeceras
            For Each Dr1 In Ds1.Tables(0).Rows

                Rarena()

                Wher = ""
                Wher = Wher & Construct(Codigo, "CLICDCTC", "N", False)
                Wher = Wher & Construct(DieIni & ":" & DieFin, "DIECDCTC", "N", False)
                Wher = Wher & Construct(FeeIni & ":" & FeeFin, "FEECDCTC", "F", False)
                Wher = Wher & Construct(Dr1.Item("CODMODE"), "MODDDCTC", "A", False)
                If Not Nada(Agentes, False) Then Wher = Wher & Construct(Replace(Agentes, ",", "|"), "AGECDCTC", "N", False)
                ' Rows here carry no DORTC columns, so quantities always come from C minus S, and
                ' the "P", "M" and exact-match checks are not applied.
                Sql = "SELECT CLICDCTC,DIECDCTC,FPACDCTC,AGECDCTC,COMCDCTC,FEVCDCTC,FEECDCTC,MARMODE,INVMODE,DDCTC.* FROM CDCTC, DDCTC, MODE WHERE ESTCDCTC < 'X' AND DOCCDCTC = 'PED' AND DOCCDCTC = DOCDDCTC AND TIPCDCTC = TIPDDCTC AND SERCDCTC = SERDDCTC AND NUMCDCTC = NUMDDCTC AND INVMODE = 'N' AND MODDDCTC = CODMODE" & Wher
                Ds = Datos.Sel(Sql, "", "", False, False, "", "", False)
                For Each Dr In Ds.Tables(0).Rows

                    Version7.QuitarNulos(Dr, True, False, "")
                    Dim Servir As Integer = 0

                    ' Any order line with a positive pending total is served in this pass.
                    For Cnt = 1 To Comun_Publico.Max_Tallas
                        Servir = Servir + Dr("C" & Format(Cnt, "00") & "DDCTC") - Dr("S" & Format(Cnt, "00") & "DDCTC")
                    Next

                    'Si hay algo que servir
                    If Servir > 0 Then

                        Ok = True

                        If Ok Then

                            For Cnt = 1 To Comun_Publico.Max_Tallas
                                Tallas(Cnt) = Dr("C" & Format(Cnt, "00") & "DDCTC") - Dr("S" & Format(Cnt, "00") & "DDCTC")
                            Next
                            Lineas_Generadas = Lineas_Generadas + 1
                            Enlace_Parcial_Tyc(Dr("DOCDDCTC"), Dr("TIPDDCTC"), Dr("SERDDCTC"), Dr("NUMDDCTC"), Dr("LINDDCTC"), Dr("CLICDCTC"), Dr("DIECDCTC"), Dr("FPACDCTC"), Dr("AGECDCTC"), Dr("COMCDCTC"), Tallas(1), Tallas(2), Tallas(3), Tallas(4), Tallas(5), Tallas(6), Tallas(7), Tallas(8), Tallas(9), Tallas(10), Tallas(11), Tallas(12), Tallas(13), Tallas(14), Tallas(15), Tallas(16), Tallas(17), Tallas(18), Tallas(19), Tallas(20), False, True, Cadena(Dr("FEVCDCTC")), Ruptura, "E", Dr("TIPDDCTC"))
                            Graba_Docu_Tyc(Dr("DOCDDCTC"), Dr("TIPDDCTC"), Dr("SERDDCTC"), Dr("NUMDDCTC"), "E")
                        End If

                    End If

                Next

                Rnormal()

            Next

            ' The count covers both passes. Printing happens only if at least one line was sent,
            ' and the filter selects ALB documents numbered NumMac through NumUltimo.
            If Lineas_Generadas > 0 Then

                NumUltimo = Datos.Max_Campo("CDCTC", "NUMCDCTC", "DOCCDCTC = 'ALB' AND SERCDCTC = '" & Replace(Par("SER"), "'", "''") & "'", "")

                Imprime("CDCA*.RPT", Quita_and(Construct(NumMac & ":" & NumUltimo, "{CDCTC.NUMCDCTC}", "N", True) & Construct("ALB", "{CDCTC.DOCCDCTC}", "A", True)), "", "", "", "", "", True, "", "", "", False, -1)
                MsgBox("Se ha generado " & Lineas_Generadas & " líneas de albarán")

            Else

                MsgBox("No se ha generado ninguna linea de albarán")

            End If

        End If

    End Sub

End Class
