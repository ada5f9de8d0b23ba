Imports System.Net.Mail
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Render

Imports MailKit.Net.Imap
Imports MailKit
Imports MimeKit

Imports CrystalDecisions.Windows.Forms

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the capture file CAP-STO.TXT, where each tab-separated record holds an article code in
    ''' field 1 and a quantity in field 2, and turns each record into a line of the DAP detail grid.
    ''' Unless the Empresa check below matches, it first runs ptcomm3 on COM port Capcom to produce
    ''' the file. The file is deleted only after a complete pass.
    ''' </summary>
    Private Sub Recoge_Sto()
        Dim Capcom As String
        Dim W_Art As String, Lot As String, W_Pun2 As Short
        Dim W_Sn0 As Double, W_Sn1 As Double, Lot_Creado As Boolean, Ds_Art As DataSet, Arr() As String
        Dim W_Elec As String = ""
        Dim Linea As String, Respuesta As Short, Fila As Short

        Capcom = Par("CAPCOM")
        ' An empty CAPCOM parameter falls back to port 2.
        If Nada(Capcom, False) Then Capcom = "2"

        If Not Empresa("MELLENIA") Then
            If Existe_fic(AppDrive & "\jgplus5\ptcomm3.exe", True) Then
                Shell(AppDrive & "\jgplus5\ptcomm3 /exit /comport:" & Capcom & " /ptaddr:A /batch:" & AppDrive & "\wsofys-7\PT600REC.TXT", AppWinStyle.MinimizedNoFocus, True)
            ElseIf Existe_fic(AppDrive & "\jgplus5\ptcomm.exe", False) Then
                FileCopy(AppDrive & "\jgplus5\ptcomm.exe", AppDrive & "\jgplus5\ptcomm3.exe")
                MsgBox("Ha sido configurado ptcomm.exe. Inténtelo de nuevo.")
            End If
        End If

        ' Waits until the capture file exists or the user declines to retry; if the user declines
        ' and the file is absent, nothing more is done.
        Do
            Espera_Archivo(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        Loop Until Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", True) OrElse MsgBoxResult.Yes <> MsgBox("(" & Glo_Catalogo & ") ¿Desea reintentar?", MsgBoxStyle.YesNo)
        If Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", False) Then
            FileOpen(1, AppDrive & "\WSOFYS-7\CAP-STO.TXT", OpenMode.Input)
            Try
            ' The grid line currently being edited is first saved or, if it fails validation or
            ' saving, cancelled.
            If Not Linea_ok(Gi("DAP")) Then
                Cancela_Detalle(Gi("DAP"), "")
            ElseIf Not Graba_Detalle(Gi("DAP"), True, True) Then
                Cancela_Detalle(Gi("DAP"), "")
            End If
            Do Until EOF(1)
                Linea = LineInput(1)
                ' A record with no tab is taken as split across two physical lines and joined with
                ' the next; on the last line no join happens.
                If InStr(Linea, vbTab) = 0 AndAlso Not EOF(1) Then Linea = Linea & LineInput(1)
                Linea = Replace(Linea, Chr(14), "")
                Arr = Get_Campos_Tab(Linea)

                W_Art = " " : Lot = ""
                ' With lots enabled and dotted codes allowed, "ABC.L7" splits into article "ABC"
                ' and lot "L7". A code ending in a dot gives the lot " ", the same single space
                ' used when there is no lot.
                If Par("LOT") = "S" AndAlso Par("LOTPUNT") <> "N" Then
                    W_Pun2 = InStr(Arr(1), ".")
                    If W_Pun2 > 0 Then
                        W_Art = Trim(Mid(Arr(1), W_Pun2 + 1, 20))
                        Arr(1) = Trim(Mid(Arr(1), 1, W_Pun2 - 1))
                        If W_Art = "" Then W_Art = " "
                    End If
                End If

                Traduce_Codigo_Articulo(Arr(1), "", W_Art, Lot, W_Sn0, W_Sn1, 0, 1)

                Ds_Art = Get_Art_Codigos(Lot_Creado, Arr(1), 0, "*", False, 0)
                If Lot_Creado Then
                    MsgBox("AVISO: Código de artículo en blanco o no encontrado" & vbCrLf & "Artículo:" & Arr(1))
                    ' The create-or-skip answer is asked once and kept in W_Elec for the rest of
                    ' the file, so later missing codes follow the first choice. An empty code
                    ' never triggers the question.
                    If Arr(1) <> "" And W_Elec = "" Then
                        If vbYes = MsgBox("¿Desea crear los artículos que no existan?", MsgBoxStyle.YesNo) Then
                            W_Elec = "S"
                        Else
                            W_Elec = "N"
                        End If
                    End If

                    If "S" <> W_Elec Then GoTo Final

                    Dim Row_Art As DataRow
                    Row_Art = New_row("ART")
                    Row_Art = Valores_Defecto_Fic(Row_Art)
                    Row_Art.Item("CODART") = Arr(1)
                    ' A 13-digit numeric code is also stored as the EAN; the article is then
                    ' looked up again so Ds_Art reflects the new record.
                    If IsNumeric(Arr(1)) And Len(Arr(1)) = 13 Then Row_Art.Item("EANART") = Arr(1)
                    QuitarNulos(Row_Art, True, False, "")
                    Graba("ART", Row_Art, "A", "", False, "", "", "", "", "")
                    Crea_Pal(Row_Art.Item("CODART"), Cadena(Row_Art.Item("DESART")), "", "", "", "")
                    Ds_Art = Get_Art_Codigos(Lot_Creado, Arr(1), 0, "*", False, 0)
                End If
                If Ds_Art.Tables(0).Rows.Count = 0 Then
                    If Not Nada(Arr(1), False) Then MsgBox("AVISO: Código de artículo en blanco o no encontrado" & vbCrLf & "Artículo:" & Arr(1))
                    ' The code "-" is the one Regulariza_Recuento's query excludes, so a record
                    ' whose article is still missing does not change stock. The rest of the loop
                    ' body still runs for it.
                    Texto("CODDAP").Text = "-"
                Else
                    Inserta_Linea(Gi("DAP"))
                    ' After Inserta_Linea, CODDAP stays read-only until the new line is ready;
                    ' events are pumped so the form can finish before the fields are filled.
                    Do While Texto("CODDAP").ReadOnly
                        Application.DoEvents()
                    Loop
                    ' Looks for an existing grid line with the same article. For the companies
                    ' matched below the answer is always Yes; otherwise the user is asked about
                    ' each matching line.
                    For Fila = 0 To GridDs(Gi("DAP")).Tables(0).Rows.Count - 1
                        If Cadena(GridDs(Gi("DAP")).Tables(0).Rows(Fila).Item("CODDAP")) = Ds_Art.Tables(0).Rows(0).Item("CODART") Then
                            If Empresa("LANVOZO") Or Empresa("BELTANIX") Then
                                Respuesta = vbYes
                            Else
                                Respuesta = MsgBox("AVISO: Artículo " & Trim(Cadena(GridDs(Gi("DAP")).Tables(0).Rows(Fila).Item("CODDAP"))) & " - " & Trim(Cadena(GridDs(Gi("DAP")).Tables(0).Rows(Fila).Item("DESDAP"))) & " con cantidad " & Cadena(GridDs(Gi("DAP")).Tables(0).Rows(Fila).Item("CANACTDAP")) & " ya existía y la nueva línea tiene cantidad " & Arr(2) & vbCr & "¿Desea acumular la línea a la anterior?", MsgBoxStyle.YesNo)
                            End If
                            If vbYes = Respuesta Then
                                ' When accumulating, the line inserted for this record is
                                ' cancelled if its code is still empty, the cursor moves to the
                                ' matching row, and the quantity is added there. For example, with
                                ' CANDAP 5 and a record quantity "2.5", the dot becomes a comma
                                ' for Valor_00, giving 7.5.
                                If Nada(Texto("CODDAP").Text, False) Then
                                    Cancela_Detalle(Gi("DAP"), "")
                                ElseIf Not Graba_Detalle(Gi("DAP"), True, True) Then
                                    Cancela_Detalle(Gi("DAP"), "")
                                End If

                                Grid(Gi("DAP")).CurrentRowIndex = Fila
                                Edita_linea(Gi("DAP"))

                                If Texto("SRECAP").Text = "STOCK" Then
                                    Texto("CANDAP").Text = CDbl(Texto("CANDAP").Text) + Valor_00(Replace(Arr(2), ".", ","))
                                Else
                                    Texto("CANACTDAP").Text = CDbl(Texto("CANACTDAP").Text) + Valor_00(Replace(Arr(2), ".", ","))
                                End If
                                If Not Graba_Detalle(Gi("DAP"), True, True) Then
                                    Cancela_Detalle(Gi("DAP"), "")
                                End If

                                GoTo Final
                            End If
                        End If
                    Next
                    Texto("CODDAP").Text = Ds_Art.Tables(0).Rows(0).Item("CODART")
                End If

                ' In a single-line If, both assignments after Then are conditional, so WLOT is set
                ' to "MAN" only when LOTDAP is filled.
                If Par("LOT") = "S" AndAlso Existe_Texto("LOTDAP") Then Texto("LOTDAP").Text = W_Art : Texto("WLOT").Text = "MAN"
                If Texto("SRECAP").Text = "STOCK" Then
                    Texto("CANDAP").Text = Valor_00(Replace(Arr(2), ".", ","))
                Else
                    Texto("CANACTDAP").Text = Valor_00(Replace(Arr(2), ".", ","))
                End If
                If Not Graba_Detalle(Gi("DAP"), True, True) Then Cancela_Detalle(Gi("DAP"), "")
Final:
            Loop
            Finally
            ' Finally closes file 1 even on an error, but Kill runs only after a full pass, so an
            ' interrupted import leaves CAP-STO.TXT in place.
            FileClose(1)
            End Try
            Kill(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        End If
        Ds_Art = Nothing
    End Sub

    ''' <summary>
    ''' Aplica a las existencias el recuento grabado de la pantalla (M-STO): cada línea deja las del
    ''' artículo en su almacén y lote en lo contado (CANDAP y PESDAP en la serie STOCK, si no lo actual,
    ''' CANACTDAP y PESACTDAP), y las del artículo (ENTART, SALART, PESART) en la suma de sus almacenes.
    ''' </summary>
    Private Sub Regulariza_Recuento()
        Dim Act As String
        If Texto("SRECAP").Text = "STOCK" Then Act = "" Else Act = "ACT"
        For Each Linea As DataRow In Sel_Valores("", "SELECT * FROM DAP WHERE DOCDAP = @P1 AND TIPDAP = @P2 AND CDPDAP = @P3 AND CODDAP <> '-'",
                                                 Texto("DOCCAP").Text, Texto("TIPCAP").Text, Valor(Texto("NUMCAP").Text)).Tables(0).Rows
            Regulariza_Stock(Linea("CODDAP"), Linea("ALMDAP"), Cadena(Linea("LOTDAP")), "RECUENTO", Valor(Linea("CAN" & Act & "DAP")), Valor(Linea("PES" & Act & "DAP")))
            ' Totals are recomputed after every line from all ARA rows of that article, not only
            ' the warehouse just changed; SUM over no ARA rows yields NULL.
            Sql_Valores("", "UPDATE ART SET ENTART = (SELECT SUM(ENTARA) FROM ARA WHERE ARTARA = CODART), SALART = (SELECT SUM(SALARA) FROM ARA WHERE ARTARA = CODART), " &
                        "PESART = (SELECT SUM(PESARA) FROM ARA WHERE ARTARA = CODART) WHERE CODART = @P1", Linea("CODDAP"))
        Next
    End Sub

    ''' <summary>
    ''' Reads the same capture file, but matches each record to a pending line of the open source
    ''' document Ddc and passes that line and the quantity to FUN-ENLACE-C-A along with a target
    ''' document number. Here the transfer tool runs only when the Empresa check matches, which is
    ''' the reverse of Recoge_Sto.
    ''' </summary>
    Private Sub Recoge_Det_Enlace(Ddc As String)
        Dim Prodoc As String, Lin As String, Fic As String, Lot As String, Arr() As String
        Dim W_Art As String, W_Pun2 As Short
        Dim W_Sn0 As Double, W_Sn1 As Double, Lot_Creado As Boolean, Prodoc1 As String
        Dim Linea As String
        Dim Ddc1 As String, Fic2 As String, Cli As String
        Dim Sto As DataSet, Art As DataSet, Det As DataSet
        Dim Num As Double
        Dim Capcom As String, Numero As String, Ar As Short
        Dim ViejoSt0 As String

        ViejoSt0 = Par("ST0")
        ' ST0's caption is set to "N" for the duration of the import and put back from ViejoSt0 at
        ' the end.
        Par_Tab.Columns("ST0").Caption = "N"
        Capcom = Par("CAPCOM")
        If Nada(Capcom, False) Then Capcom = "2"

        If Empresa("MELLENIA") Then
            If Existe_fic(AppDrive & "\jgplus5\ptcomm3.exe", True) Then
                Shell(AppDrive & "\jgplus5\ptcomm3 /exit /comport:" & Capcom & " /ptaddr:A /batch:" & AppDrive & "\wsofys-7\PT600REC.TXT", AppWinStyle.MinimizedNoFocus, True)
            ElseIf Existe_fic(AppDrive & "\jgplus5\ptcomm.exe", False) Then
                FileCopy(AppDrive & "\jgplus5\ptcomm.exe", AppDrive & "\jgplus5\ptcomm3.exe")
                MsgBox("Ha sido configurado ptcomm.exe. Inténtelo de nuevo.")
            End If
        End If

        Do
            Espera_Archivo(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        Loop Until Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", True) OrElse MsgBoxResult.Yes <> MsgBox("(" & Glo_Catalogo & ") ¿Desea reintentar?", MsgBoxStyle.YesNo)

        Fic2 = Set_Eor(Ddc)
        Prodoc = Set_Fic_Cab(Ddc, Fic2)
        ' If Set_Eor returns "E", the CLI and CDC columns are used; any other value uses PRO and
        ' CDP.
        If Fic2 = "E" Then
            Cli = "CLI"
            Numero = "CDC"
        Else
            Cli = "PRO"
            Numero = "CDP"
        End If

        ' Pending grid edits are saved first, so the queries below see current data.
        Graba_Grids("")

        If Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", False) Then
            W_Sn1 = 0
            Fic = Nom_Fic3(Prodoc)
            Prodoc1 = Procesa_Funcion("(FUN-PROXIMODOC=" & Fic & ")")
            Ddc1 = Set_Fic_Cab(Prodoc1, Fic2)
            ' Looks for a document of the next type, taken from FUN-PROXIMODOC, that is still in
            ' state 'P', has the same CLI or PRO value and is dated today. If the user accepts,
            ' its number goes into W_Sn1; otherwise W_Sn1 stays 0.
            Det = Sel("SELECT * FROM " & Ddc1 & " WHERE EST" & Ddc1 & " = 'P' AND " & Cli & Ddc1 & " = " & Texto(Cli & Prodoc).Text & Construct(Date.Today, "FEC" & Ddc1, "F", False), "", "", False, False, "", "", False)
            If Det.Tables(0).Rows.Count > 0 Then
                If MsgBoxResult.Yes = MsgBox("¿Desea añadir las líneas al documento creado hoy número " & Det.Tables(0).Rows(0).Item("NUM" & Ddc1) & "?", MsgBoxStyle.YesNo) Then
                    W_Sn1 = Det.Tables(0).Rows(0).Item("NUM" & Ddc1)
                End If
            End If

            FileOpen(1, AppDrive & "\WSOFYS-7\CAP-STO.TXT", OpenMode.Input)
            Try
            Do Until EOF(1)
                Linea = LineInput(1)
                If InStr(Linea, vbTab) = 0 AndAlso Not EOF(1) Then Linea = Linea & LineInput(1)
                Linea = Replace(Linea, Chr(14), "")
                Arr = Get_Campos_Tab(Linea)

                W_Art = " " : Lot = ""
                If Par("LOT") = "S" AndAlso Par("LOTPUNT") <> "N" Then
                    W_Pun2 = InStr(Arr(1), ".")
                    If W_Pun2 > 0 Then
                        W_Art = Trim(Mid(Arr(1), W_Pun2 + 1, 20))
                        Arr(1) = Trim(Mid(Arr(1), 1, W_Pun2 - 1))
                        If W_Art = "" Then W_Art = " "
                    End If
                End If

                ' Unlike Recoge_Sto, the last numeric output goes to Num, because W_Sn1 here holds
                ' the target document number.
                Traduce_Codigo_Articulo(Arr(1), "", W_Art, Lot, W_Sn0, Num, 0, 1)

                Art = Get_Art_Codigos(Lot_Creado, Arr(1), 0, "*", False, 0)
                If Lot_Creado Then
                    MsgBox("AVISO: Código de artículo en blanco o no encontrado." & vbCrLf & "Artículo:" & Arr(1))
                    GoTo Final
                End If

                ' Only the first source line for this article whose CAN still exceeds CA1 is used;
                ' if the article has no such line, no row is found and the record is skipped.
                Sto = Sel("SELECT * FROM " & Ddc & " WHERE DOC" & Ddc & " = '" & Texto("DOC" & Prodoc).Text.Replace("'", "''") & "' AND TIP" & Ddc & " = '" & Texto("TIP" & Prodoc).Text.Replace("'", "''") & "' AND " & Numero & Ddc & " = " & Texto("NUM" & Prodoc).Text & " AND COD" & Ddc & " = '" & Cadena(Art.Tables(0).Rows(0).Item("CODART")).Replace("'", "''") & "' AND CAN" & Ddc & " > CA1" & Ddc, "", "", False, False, "", "", False)

                If Sto.Tables(0).Rows.Count > 0 Then
                    For Ar = 0 To GridDs(Gi(Ddc)).Tables(0).Rows.Count - 1
                        If GridDs(Gi(Ddc)).Tables(0).Rows(Ar).Item("LIN" & Ddc) = Sto.Tables(0).Rows(0).Item("LIN" & Ddc) Then
                            Grid(Gi(Ddc)).CurrentRowIndex = Ar
                            Edita_linea(Gi(Ddc))
                        End If
                    Next

                    If Par("LOT") = "S" Then
                        Sto.Tables(0).Rows(0).Item("LOT" & Ddc) = W_Art
                        Texto("WLOT").Text = "MAN"
                        ' The lot goes into LOT and a non-empty Lot output into CA2 of the source
                        ' line, which is written back before the link call.
                        If Lot <> "" Then
                            Sto.Tables(0).Rows(0).Item("CA2" & Ddc) = Lot
                        End If
                        Graba(Ddc, Sto.Tables(0).Rows(0), "", "", False, "", "", "", "", "")
                    End If

                    Lin = Sto.Tables(0).Rows(0).Item("LIN" & Ddc)

                    Procesa_Funcion("(FUN-ENLACE-C-A=" & Prodoc & "|" & Texto("DOC" & Prodoc).Text & "|" & Texto("TIP" & Prodoc).Text & "|???|" & Prodoc1 & "|" & Texto("TIP" & Prodoc).Text & "|" & Texto("NUM" & Prodoc).Text & "|" & Texto("NUM" & Prodoc).Text & "||||||||||||||" & Fic2 & "||||N||" & Date.Today & "|" & Lin & "|" & Valor_00(Replace(Arr(2), ".", ",")) & "|" & W_Sn1 & "|A|0||)")
                    ' The link leaves the target document number in VA2, so the first record
                    ' passes 0 and later records pass the number read back here.
                    W_Sn1 = Texto("VA2" & Prodoc).Text
                End If
Final:
            Loop
            Finally
            FileClose(1)
            End Try
            Kill(AppDrive & "\WSOFYS-7\CAP-STO.TXT")

            ' After the file is processed, a new blank line is opened in the Ddc grid.
            Inserta_Linea(Gi(Ddc))
        End If
        Det = Nothing
        Sto = Nothing
        Art = Nothing
        Par_Tab.Columns("ST0").Caption = ViejoSt0
    End Sub
End Class
