Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms
Partial Public Class FR_MANT
    Inherits Form

    Private Function Buscar_Art(ByVal CodArt As String, ByVal DesArt As String, ByVal CodCli As String,
                                ByVal Eor As String, ByVal Boton_Art As String, ByVal CampoCod As String,
                                ByVal CampoDes As String, ByVal Proveedor As String,
                                ByRef Cantidad As Double, ByRef Peso As Double, ByRef Que_Hacer As String,
                                Optional ByVal Cond_Adic As String = "") As String
        Dim e As EventArgs = New System.EventArgs()
        Dim Ds_Art As DataSet
        Dim Ean_Part As String
        Dim CodArt_Ori As String = CodArt
        Dim Campos_Sql As String
        Dim Km As Double
        Cantidad = 0
        Peso = 0
        Km = 0
        If CodArt = "" And DesArt = "" Then : Return "" : End If
        If Version7.Es_Ean128(CodArt) Then : Return CodArt : End If
        Ds_Art = Nothing
        Ean_Part = CodArt
        ' A code that already has a real description (not "*", not "*NO_EXISTE*" and not empty by
        ' Nada) counts as resolved and is returned untouched. The search below runs only for bare
        ' codes or descriptions marked with "*".
        If CodArt <> "" And DesArt <> "*" And DesArt <> "*NO_EXISTE*" And Not Nada(DesArt, False) Then : Return CodArt : End If
        ' With no code, the search runs by description. A non-wildcard description is handed to
        ' the article button as an action script; the function itself always returns "" here, and
        ' a wildcard description does nothing.
        If CodArt = "" Then
            If Not wilcard(DesArt) Then
                If Existe_Texto(CampoDes) = True Then : Texto(CampoDes).Text = "" : End If
                No_Enfoque = True
                If Not Nada(Cond_Adic, False) Then : Comm_Par1 = "CONDICION_ADICIONAL=" & Cond_Adic : End If
                Loc_Acciones = "(FUN-BUSCAR-PAL=" & DesArt & ")(FUN-ENFOCA-LIS=)"
                ' The client assignment is put in front of the search actions so that it runs
                ' first whenever a CLI field for the current Fic exists.
                If Existe_Texto("CLI" & Fic) Then : Loc_Acciones = "(FUN-ASIGNACION=#CLIENTE|" & TextoText("CLI" & Fic) & ")" & Loc_Acciones : End If
                Boton_Click(Boton(Boton_Art), e)
            End If
            Return ""
        End If
        ' Entered for any non-wildcard code or any code starting with "+". A wildcard code without
        ' "+" skips this block and is returned unchanged at the end.
        If Not wilcard(CodArt) Or Mid(CodArt, 1, 1) = "+" Or (Not wilcard(CodArt) And Par("BUSSREPRM") = "S") Then

            If SqlServer Then
                ' Accesos_Varios caches the probe result as "|FICAEA=N" or "|FICAEA=S". AEA is
                ' then queried for rows only once per session, and the lookup below runs only when
                ' it had some.
                If InStr(Accesos_Varios, "FICAEA") = 0 Then
                    Ds_Art = Sel("SELECT TOP 1 EANAEA FROM AEA", "", "", False, False, "", "", False)
                    If Ds_Art.Tables(0).Rows.Count = 0 Then
                        Accesos_Varios &= "|FICAEA=N"
                    Else
                        Accesos_Varios &= "|FICAEA=S"
                    End If
                End If
                If InStr(Accesos_Varios, "FICAEA=S") > 0 Then
                    Ds_Art = Sel("SELECT DESAEA, CANAEA, ARTAEA, DESART FROM AEA INNER JOIN ART ON ARTAEA = CODART WHERE EANAEA = '" & Replace(CodArt, "'", "''") & "'", "", "", True, False, "", "", False)
                    If Ds_Art.Tables.Count > 0 Then
                        If Ds_Art.Tables(0).Rows.Count > 0 Then
                            ' Outside M-ETX, the quantity is CANAEA scaled by a non-zero WCAN. For
                            ' example, CANAEA 6 with WCAN 2 gives Cantidad 12, which is also
                            ' written back into WCAN. On M-ETX, Cantidad stays 0.
                            If Pantalla <> "M-ETX" Then
                                Cantidad = Valor(Ds_Art.Tables(0).Rows(0).Item("CANAEA"))
                                If Existe_Texto("WCAN") = True Then
                                    If Valor(TextoText("WCAN")) <> 0 Then
                                        Cantidad *= Valor(TextoText("WCAN"))
                                        Texto("WCAN").Text = Cantidad
                                    End If
                                End If
                            End If
                            If Existe_Texto("DESAEA") = True Then
                                ' An empty DESAEA falls back to the article's own DESART.
                                If Nada(Ds_Art.Tables(0).Rows(0).Item("DESAEA"), False) = True Then
                                    Texto("DESAEA").Text = Cadena(Ds_Art.Tables(0).Rows(0).Item("DESART"))
                                Else
                                    Texto("DESAEA").Text = Cadena(Ds_Art.Tables(0).Rows(0).Item("DESAEA"))
                                End If
                            End If
                            If Existe_Texto("CANAEA") = True Then : Texto("CANAEA").Text = Cantidad : End If
                            ' On M-ETX a match returns the scanned code at once. Other screens
                            ' continue at Sigue_Ean, where CodArt is still the scanned text and is
                            ' resolved to an article code.
                            If Pantalla <> "M-ETX" Then GoTo Sigue_Ean
                            Return CodArt
                        Else
                            ' With no AEA match the display fields are cleared. Only M-ETX stops
                            ' here; other screens go on to the normal lookups.
                            If Existe_Texto("DESAEA") = True Then : Texto("DESAEA").Text = "" : End If
                            If Existe_Texto("CANAEA") = True Then : Texto("CANAEA").Text = 0 : End If
                            If Pantalla = "M-ETX" Then
                                Return CodArt
                            End If
                        End If
                    End If
                End If
Sigue_Ean:
                ' A "+" code that is also a wildcard becomes the marker "ELIGE-PRM", which is
                ' resolved against PRM further down.
                If wilcard(CodArt) And Mid(CodArt, 1, 1) = "+" Then
                    CodArt = "ELIGE-PRM"
                Else
                    CodArt = PA_Buscar_Art(CodArt)
                    ' When PA_Buscar_Art finds nothing, a 13-digit code starting 23, 25 or 26 is
                    ' read as characters 3-7 (article part) and 8-12 (value part). For example,
                    ' "2312345006789" gives article "12345" and value "00678".
                    If CodArt = "" And (Mid(Ean_Part, 1, 2) = "23" Or Mid(Ean_Part, 1, 2) = "25" Or Mid(Ean_Part, 1, 2) = "26") And Es_Ean13(Ean_Part) Then
                        ' With BALCO1ART set, CO1ART is matched first against the zero-padded
                        ' six-character form ("012345"). It is then matched against the number
                        ' reformatted by Valor_Str.
                        If Par("BALCO1ART") = "S" Then
                            Ds_Art = Sel("SELECT CODART FROM ART WHERE CO1ART = '0" & Mid(Ean_Part, 3, 5) & "'", "", "", False, False, "", "", False)
                            If Ds_Art.Tables(0).Rows.Count > 0 Then
                                CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                            Else
                                Ds_Art = Sel("SELECT CODART FROM ART WHERE CO1ART = '" & Valor_Str(Valor(Mid(Ean_Part, 3, 5))) & "'", "", "", False, False, "", "", False)
                                If Ds_Art.Tables(0).Rows.Count > 0 Then
                                    CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                                End If
                            End If
                        Else
                            ' Without BALCO1ART, PA_Buscar_Art is tried three times and the first
                            ' non-empty answer wins: with the numeric value, then with "0" in
                            ' front, then with the raw five characters.
                            CodArt = PA_Buscar_Art(Valor(Mid(Ean_Part, 3, 5)))
                            If CodArt = "" Then
                                CodArt = PA_Buscar_Art("0" & Mid(Ean_Part, 3, 5))
                                If CodArt = "" Then : CodArt = PA_Buscar_Art(Mid(Ean_Part, 3, 5)) : End If

                            End If
                        End If
                        If CodArt <> "" Then
                            ' Km is the value part divided by 100, so "00678" gives 6.78.
                            Km = Valor(Mid(Ean_Part, 8, 5)) / 100

                            Ds_Art = Sel("SELECT PV1ART, KOUART FROM ART WHERE CODART = '" & Replace(CodArt, "'", "''") & "'", "", "", False, False, "", "", False)

                            If Ds_Art.Tables(0).Rows.Count > 0 Then
                                ' The division happens only when PV1ART is positive. With no row,
                                ' or PV1ART of zero or less, Cantidad and Peso stay 0.
                                If Ds_Art.Tables(0).Rows(0).Item("PV1ART") > 0 Then
                                    ' KOUART "K" puts the result into Peso and leaves Cantidad 0;
                                    ' any other value puts it into Cantidad. For example, Km 6.78
                                    ' with PV1ART 2 gives 3.39.
                                    If Ds_Art.Tables(0).Rows(0).Item("KOUART") = "K" Then
                                        Peso = Km / Ds_Art.Tables(0).Rows(0).Item("PV1ART")
                                        Cantidad = 0
                                    Else
                                        Cantidad = Km / Ds_Art.Tables(0).Rows(0).Item("PV1ART")
                                    End If

                                End If

                            End If


                        End If
                    End If
                    ' Cached like FICAEA: "|USAEANESP=S" is recorded once any EANART ends in the
                    ' placeholder letters "iiiii" or "ppppp".
                    If InStr(Accesos_Varios, "USAEANESP") = 0 Then
                        Ds_Art = Sel("SELECT TOP 1 CODART FROM ART WHERE EANART LIKE '%iiiii' OR EANART LIKE '%ppppp'", "", "", False, False, "", "", False)
                        If Ds_Art.Tables(0).Rows.Count = 0 Then
                            Accesos_Varios &= "|USAEANESP=N"
                        Else
                            Accesos_Varios &= "|USAEANESP=S"
                        End If
                    End If
                    ' Matching uses the first 7 characters of the original code against the first
                    ' 7 of EANART, and only the first row returned is used. "iiiii" also sets
                    ' Que_Hacer to "CANTIDAD ES IMPORTE"; both forms take characters 8-12 divided
                    ' by 100 as Cantidad.
                    If CodArt = "" And InStr(Accesos_Varios, "USAEANESP=S") > 0 Then
                        Ds_Art = Sel("SELECT CODART, EANART, PV1ART FROM ART WHERE SUBSTRING(EANART,1,7) = '" & Replace(Mid(CodArt_Ori, 1, 7), "'", "''") & "'", "", "", False, False, "", "", False)

                        If Ds_Art.Tables(0).Rows.Count > 0 Then
                            If Mid(Ds_Art.Tables(0).Rows(0).Item("EANART"), 8, 5) = "iiiii" Then
                                Que_Hacer = "CANTIDAD ES IMPORTE"
                                Cantidad = Valor(Mid(CodArt_Ori, 8, 5)) / 100
                                CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                            End If
                            If Mid(Ds_Art.Tables(0).Rows(0).Item("EANART"), 8, 5) = "ppppp" Then
                                Cantidad = Valor(Mid(CodArt_Ori, 8, 5)) / 100
                                CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                            End If

                        End If
                    End If
                End If
                ' This check runs after any resolution above and can override it. A numeric code
                ' shared by more than one EANART is returned raw with Que_Hacer "BUSCAR EANART",
                ' leaving the choice to the caller.
                If Par("EANSELEC") = "S" Then
                    If Ean_Part <> "" And IsNumeric(Ean_Part) Then
                        Ds_Art = Sel("SELECT CODART FROM ART WHERE EANART = '" & Ean_Part & "'", "", "", False, False, "", "", False)
                        If Ds_Art.Tables(0).Rows.Count > 1 Then
                            Que_Hacer = "BUSCAR EANART"
                            Ds_Art.Dispose()
                            Ds_Art = Nothing
                            Return Ean_Part
                        End If
                    End If
                End If
                ' With BUSCODART set, an unresolved plain code is returned with "*" appended.
                ' Screen U-PED-PREP is the exception and gets it back bare.
                If CodArt = "" And Not wilcard(CodArt_Ori) And Par("BUSCODART") = "S" Then
                    If Pantalla = "U-PED-PREP" Then
                        Return CodArt_Ori
                    Else
                        Return CodArt_Ori & "*"
                    End If
                End If
                ' The leading "+" is stripped and PRM is filtered by this Proveedor. Exactly one
                ' row resolves to its ARTPRM; zero or several rows keep "ELIGE-PRM".
                If CodArt = "ELIGE-PRM" Then
                    If Mid(Ean_Part, 1, 1) = "+" Then
                        Campos_Sql = Mid(Ean_Part, 2, Len(Ean_Part))
                    Else
                        Campos_Sql = Ean_Part
                    End If
                    Ds_Art = Sel("SELECT ARTPRM FROM PRM WHERE PROPRM = " & Valor(Proveedor) & Construct(Campos_Sql, "SREPRM", "A", False), "", "", False, False, "", "", False)
                    If Ds_Art.Tables(0).Rows.Count = 1 Then
                        CodArt = Ds_Art.Tables(0).Rows(0).Item("ARTPRM")
                    Else
                        CodArt = "ELIGE-PRM"
                    End If
                End If
                ' The SQL Server path always ends here, so the lookups from Existe_Art onward run
                ' only on other engines.
                Return CodArt
            Else
                ' On other engines a 13-digit numeric code is checked against EANART before
                ' anything else.
                If IsNumeric(CodArt) And Len(CodArt) = 13 Then
                    Ds_Art = Sel("SELECT CODART FROM ART WHERE EANART = '" & CodArt & "'", "", "", True, False, "", "", False)
                    If Ds_Art.Tables(0).Rows.Count > 0 Then
                        CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                        Ds_Art.Dispose()
                        Ds_Art = Nothing
                        Return CodArt
                    End If
                End If
            End If
            ' The lookups run in a fixed order and the first hit wins: the code itself, EANART,
            ' AEA (which also sets Cantidad from CANAEA), then CO1ART.
            If Existe_Art(CodArt) = True Then : Return CodArt : End If
            Ds_Art = Sel("SELECT CODART FROM ART WHERE EANART = '" & Replace(CodArt, "'", "''") & "'", "", "", True, False, "", "", False)
            If Ds_Art.Tables(0).Rows.Count > 0 Then
                CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                Ds_Art.Dispose()
                Ds_Art = Nothing
                Return CodArt
            End If
            Ds_Art = Sel("SELECT CANAEA, ARTAEA FROM AEA WHERE EANAEA = '" & Replace(CodArt, "'", "''") & "'", "", "", True, False, "", "", False)

            If Ds_Art.Tables(0).Rows.Count > 0 Then
                CodArt = Ds_Art.Tables(0).Rows(0).Item("ARTAEA")
                Cantidad = Valor(Ds_Art.Tables(0).Rows(0).Item("CANAEA"))
                Ds_Art.Dispose()
                Ds_Art = Nothing
                Return CodArt
            End If
            Ds_Art = Sel("SELECT CODART FROM ART WHERE CO1ART = '" & Replace(CodArt, "'", "''") & "'", "", "", True, False, "", "", False)
            If Ds_Art.Tables(0).Rows.Count > 0 Then
                CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                Ds_Art.Dispose()
                Ds_Art = Nothing
                Return CodArt
            End If
            ' A "++" prefix searches through CLN. The filter is built by Construct on SRECLN from
            ' up to 15 characters after the prefix. Quita_and wraps it because it follows WHERE
            ' directly, not another condition as in the PRM query above.
            If Mid(CodArt, 1, 2) = "++" Then
                Ds_Art = Sel("SELECT CODART FROM ART WHERE CODART IN ( SELECT ARTCLN FROM CLN WHERE " & Quita_and(Construct(Mid(CodArt, 3, 15), "SRECLN", "A", False)) & ")", "", "", False, False, "", "", False)
                If Ds_Art.Tables(0).Rows.Count > 0 Then
                    CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                    Ds_Art.Dispose()
                    Ds_Art = Nothing
                    Return CodArt
                End If
            Else
                ' For a single "+", "ELIGE-PRM" is returned when more than one PRM row from other
                ' providers matches. Otherwise the first article whose ARTPRM matches the filter
                ' is returned.
                If Mid(CodArt, 1, 1) = "+" And Len(CodArt) > 1 Then
                    Ds_Art = Sel("SELECT * FROM PRM WHERE PROPRM <> " & Valor(Proveedor) & Construct(Mid(CodArt, 2, 15), "SREPRM", "A", False), "", "", False, False, "", "", False)
                    If Ds_Art.Tables(0).Rows.Count > 1 Then
                        Return "ELIGE-PRM"
                    End If
                    Ds_Art = Sel("SELECT CODART FROM ART WHERE CODART IN ( SELECT ARTPRM FROM PRM WHERE " & Quita_and(Construct(Mid(CodArt, 2, 15), "SREPRM", "A", False)) & ")", "", "", False, False, "", "", False)
                    If Ds_Art.Tables(0).Rows.Count > 0 Then
                        CodArt = Ds_Art.Tables(0).Rows(0).Item("CODART")
                        Ds_Art.Dispose()
                        Ds_Art = Nothing
                        Return CodArt
                    End If
                End If
            End If
' Any code this branch could not resolve comes back as "".
Sigue:
            Return ""
        End If
        ' Reached only by a wildcard code without "+", which is returned as entered.
        If Not Ds_Art Is Nothing Then
            Ds_Art.Dispose()
            Ds_Art = Nothing
        End If
        Return CodArt
    End Function
    Private Function Buscar_Mae(ByVal ClvMae As String, ByVal NomMae As String, ByVal Boton_Mae As String,
                                ByVal CampoCod As String, ByVal CampoDes As String) As String
        Dim e As EventArgs = New System.EventArgs()
        Dim Ds_Mae As DataSet
        Dim nom_tmp() As String
        If ClvMae = "" And NomMae = "" Then : Return "" : End If
        ' Same early exits as Buscar_Art: both empty gives "", and a code with a real name is
        ' returned as it is.
        If ClvMae <> "" And NomMae <> "*" And Not Nada(NomMae, False) Then : Return ClvMae : End If
        Ds_Mae = Nothing
        If ClvMae = "" Then
            If Not wilcard(NomMae) Then
                If Existe_Texto(CampoDes) = True Then : Texto(CampoDes).Text = "" : End If
                No_Enfoque = True
                ' On SQL Server the name is split at spaces. ReDim Preserve guarantees indices 1
                ' and 2 exist even for a one-word name, and Cadena_Sql_Lit turns the missing
                ' entries into "". The filter matches NOMMAE with "%" in place of spaces ("ALFA
                ' BETA" gives '%ALFA%BETA%'), the two words in reverse order, or CLI rows where
                ' each word appears in RZSCLI or NOMCLI.
                If SqlServer Then
                    nom_tmp = Get_Campos_Coma(Replace(NomMae, " ", ","))
                    ReDim Preserve nom_tmp(2)
                    nom_tmp(1) = Replace(Cadena_Sql_Lit(nom_tmp(1)), "'", "''")
                    nom_tmp(2) = Replace(Cadena_Sql_Lit(nom_tmp(2)), "'", "''")
                    Loc_Acciones = "(BOT-HER-BUS)(FUN-ACEPTA-BUS=AND CLVMAE IN (SELECT CLVMAE FROM MAE WHERE NOMMAE LIKE '%" & Replace(Replace(NomMae, "'", "''"), " ", "%") & "%' ) OR ( NOMMAE LIKE '%" & nom_tmp(2) & "%" & nom_tmp(1) & "%' ) OR ( CLVMAE IN (SELECT CUECLI AS CUE FROM CLI WHERE RZSCLI LIKE '%" & nom_tmp(1) & "%' OR NOMCLI LIKE '%" & nom_tmp(1) & "%' ) AND CLVMAE IN (SELECT CUECLI AS CUE FROM CLI WHERE RZSCLI LIKE '%" & nom_tmp(2) & "%' OR NOMCLI LIKE '%" & nom_tmp(2) & "%' )) )(BOT-HER-ACE)"
                Else
                    ' Other engines just fill NOMMAE in the search form and accept.
                    Loc_Acciones = "(BOT-HER-BUS)(FUN-ASIGNACION=NOMMAE|" & NomMae & ")(BOT-HER-ACE)"
                End If
                Boton_Click(Boton(Boton_Mae), e)
            End If
            Return ""
        End If
        If Not wilcard(ClvMae) Then
            ' A 10-digit numeric code is checked directly in MAE first; every other non-wildcard
            ' code is checked through Existe_Mae.
            If IsNumeric(ClvMae) And Len(ClvMae) = 10 Then
                Ds_Mae = Sel("SELECT ClvMae FROM Mae WHERE CLVMAE = '" & ClvMae & "'", "", "", True, False, "", "", False)
                If Ds_Mae.Tables(0).Rows.Count > 0 Then
                    ClvMae = Ds_Mae.Tables(0).Rows(0).Item("ClvMae")
                    Ds_Mae.Dispose()
                    Ds_Mae = Nothing
                    Return ClvMae
                End If
            End If
            If Existe_Mae(ClvMae) = True Then
                If Not Ds_Mae Is Nothing Then : Ds_Mae.Dispose() : End If
                Ds_Mae = Nothing
                Return ClvMae
            End If
        End If
' Wildcard codes and codes not found both return "".
Sigue:
        Return ""
    End Function
    ''' <summary>
    ''' Returns "" for Nothing so that Replace and string concatenation in Buscar_Mae always receive
    ''' a string; any other value passes through unchanged.
    ''' </summary>
    Private Shared Function Cadena_Sql_Lit(ByVal Valor_Txt As String) As String
        If Valor_Txt Is Nothing Then : Return "" : End If
        Return Valor_Txt
    End Function
    ''' <summary>
    ''' Opens the M-PRM screen pre-searched on SREPRM with the code minus its leading "+".
    ''' Comm_Envio passes the calling screen, the target field Campo and the ARTPRM column, so the
    ''' chosen row can be sent back.
    ''' </summary>
    Private Sub Elige_Prm(ByVal Codart As String, ByVal Campo As String)
        Dim Campos_Sql As String
        If Mid(Codart, 1, 1) = "+" Then
            Campos_Sql = Mid(Codart, 2, Len(Codart))
        Else
            Campos_Sql = Codart
        End If
        Comm_Pantalla_Acciones = "(BOT-HER-BUS)(FUN-ASIGNACION=SREPRM|" & Campos_Sql & ")(BOT-HER-ACE)"
        Comm_Pantalla = "M-PRM"
        Comm_Envio = Pantalla & "|" & Comm_Pantalla & "|0|" & Campo & "|ARTPRM"
        Abre_Form(Comm_Pantalla, False, False)
    End Sub
    Private Sub Buscar_Cli(ByVal CodCli As String, ByVal NomCli As String, ByVal Boton_Cli As String, ByVal CampoNomCli As String)
        Dim e As EventArgs = New System.EventArgs()
        ' Asterisks are removed before the test, so a name made only of "*" counts as empty and
        ' starts no search.
        NomCli = Replace(NomCli, "*", "")
        If Nada(CodCli, True) And NomCli <> "" Then
            If Existe_Texto(CampoNomCli) = True Then : Texto(CampoNomCli).Text = "" : End If
            No_Enfoque = True
            ' The search runs only when the code is empty; any existing client name display is
            ' cleared first.
            Loc_Acciones = "(FUN-BUSCAR-PCL=" & NomCli & ")(FUN-ENFOCA-LIS=)"
            Boton_Click(Boton(Boton_Cli), e)
        End If
    End Sub
    Public Sub Buscar_Pro(ByVal CodPro As String, ByVal NomPro As String, ByVal Boton_Pro As String, ByVal CampoNomPro As String)
        Dim e As EventArgs = New System.EventArgs()
        NomPro = Replace(NomPro, "*", "")
        ' Same flow as Buscar_Cli, with the provider search action.
        If Nada(CodPro, True) And NomPro <> "" Then
            If Existe_Texto(CampoNomPro) = True Then : Texto(CampoNomPro).Text = "" : End If
            No_Enfoque = True
            Loc_Acciones = "(FUN-BUSCAR-PPL=" & NomPro & ")(FUN-ENFOCA-LIS=)"
            Boton_Click(Boton(Boton_Pro), e)
        End If
    End Sub
    Private Sub Grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Digits 1-9 on the main row or numpad switch tabs; every other key goes to the form's
        ' KeyDown handler. The numpad test uses KeyData, which includes modifier keys, so a numpad
        ' digit pressed with a modifier is not treated as a tab key.
        If (e.KeyValue >= Keys.D1 And e.KeyValue <= Keys.D9) Or (e.KeyData >= Keys.NumPad1 And e.KeyData <= Keys.NumPad9) Then
            Activa_Tab_Tecla(e.KeyValue)
        Else
            FR_MANT_KeyDown(sender, e)
        End If
    End Sub
    Private Function Calcula(ByVal Txt As String) As Double
        Dim In_Pa, Out_Pa As Short
        Dim Letra, Del_Parentesis As String
        ' When both separators appear, dots are taken as thousands separators and removed:
        ' "1.234,5" becomes "1234,5".
        If InStr(Txt, ",") > 0 And InStr(Txt, ".") > 0 Then
            Txt = Replace(Txt, ".", "")
        End If
Otra_Vez:
        ' Each "(" restarts the collected text, so the first ")" closes the innermost group. That
        ' group is evaluated by Calcula_Simple, spliced back in place of the parentheses, and the
        ' scan restarts from the beginning. For example, "2*(3+(1+1))" becomes "2*(3+2)" and then
        ' "2*5". Only up to 500 characters after each ")" are kept.
        Out_Pa = 0 : Del_Parentesis = ""
        While Out_Pa <= Len(Txt)
            Out_Pa += 1 : Letra = Mid(Txt, Out_Pa, 1)
            If Letra = "(" Then : In_Pa = Out_Pa - 1 : Del_Parentesis = "" : End If
            If Letra = ")" Then
                Del_Parentesis = Calcula_Simple(Del_Parentesis)
                Txt = Trim(Mid(Txt, 1, In_Pa) & Del_Parentesis & Mid(Txt, Out_Pa + 1, 500)) : GoTo Otra_Vez
            End If
            If Not (Del_Parentesis = "" And Letra = "(") Then : Del_Parentesis = Del_Parentesis & Letra : End If
        End While
        Return Calcula_Simple(Txt)
    End Function

End Class
