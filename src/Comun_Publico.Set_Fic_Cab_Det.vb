' Turns a document code, or a header or detail table name, into the matching header or detail
' table name, choosing between paired names by the side flag Eor. Set_Fic_Cab and Set_Fic_Det
' share the same lookup: exact codes first, then a two-letter prefix, then a one-letter prefix,
' and finally the input itself. Set_Eor reverses the mapping by telling from a table name whether
' it belongs to the "E" or the "R" group. The remaining helpers pick one name of a pair from the
' flag alone. Empresa("WINCE") can switch the sales order tables to the PDCAB/PDDET pair.
Partial Module Comun_Publico

    ''' <summary>
    ''' Gives the header table for a detail table name or a document code. Only the exact value "E"
    ''' (or "6", mapped to it) selects the first name of each pair; "R", an empty string or any
    ''' other value selects the second.
    ''' </summary>
    Public Function Set_Fic_Cab(ByVal Ddc_o_Doc As String, ByVal Eor As String) As String
        ' This check runs before any upper-casing, so only the exact upper-case "NOM" and "MOV"
        ' get an empty result; "nom" goes on to the lookup below.
        If Ddc_o_Doc = "NOM" Or Ddc_o_Doc = "MOV" Then
            Set_Fic_Cab = ""
            Exit Function
        End If
        ' Eor is passed ByVal, so mapping "6" to "E" changes only the local copy and not the
        ' caller's variable.
        If Eor = "6" Then
            Eor = "E"
        End If
        ' The exact codes are matched in any letter case, so "fac" with "E" returns "CFC".
        Select Case UCase(Ddc_o_Doc)
            Case "DRC"
                Set_Fic_Cab = "CRC"
            Case "DPC"
                ' Both sales order codes, DPC and PED/TIP with "E", check Empresa("WINCE") and
                ' switch to "PDCAB" when it is true.
                If Empresa("WINCE") Then
                    Set_Fic_Cab = "PDCAB"
                Else
                    Set_Fic_Cab = "CPC"
                End If
            Case "DAC"
                Set_Fic_Cab = "CAC"
            Case "DFC"
                Set_Fic_Cab = "CFC"
            Case "DRP"
                Set_Fic_Cab = "CRP"
            Case "DPP"
                Set_Fic_Cab = "CPP"
            Case "DAP"
                Set_Fic_Cab = "CAP"
            Case "DFP"
                Set_Fic_Cab = "CFP"
            Case "PRE"
                If Eor = "E" Then
                    Set_Fic_Cab = "CRC"
                Else
                    Set_Fic_Cab = "CRP"
                End If
            Case "PED"
                If Eor = "E" Then
                    If Empresa("WINCE") Then
                        Set_Fic_Cab = "PDCAB"
                    Else
                        Set_Fic_Cab = "CPC"
                    End If
                Else
                    Set_Fic_Cab = "CPP"
                End If
            Case "TIP"
                If Eor = "E" Then
                    If Empresa("WINCE") Then
                        Set_Fic_Cab = "PDCAB"
                    Else
                        Set_Fic_Cab = "CPC"
                    End If
                Else
                    Set_Fic_Cab = "CPP"
                End If
            Case "ALB"
                If Eor = "E" Then
                    Set_Fic_Cab = "CAC"
                Else
                    Set_Fic_Cab = "CAP"
                End If
            Case "TIC"
                If Eor = "E" Then
                    Set_Fic_Cab = "CAC"
                Else
                    Set_Fic_Cab = "CAP"
                End If
            Case "FAC"
                If Eor = "E" Then
                    Set_Fic_Cab = "CFC"
                Else
                    Set_Fic_Cab = "CFP"
                End If
            Case Else
                Dim Letras_Pre_Ped_Alb_Fac As String
                ' The prefix comes from the original string, not the upper-cased one, so a
                ' lower-case "pe01" matches no prefix here or in the one-letter step and is
                ' returned unchanged.
                Letras_Pre_Ped_Alb_Fac = Mid(Ddc_o_Doc, 1, 2)
                Select Case Letras_Pre_Ped_Alb_Fac
                    Case "PR"
                        If Eor = "E" Then
                            Set_Fic_Cab = "CRC"
                        Else
                            Set_Fic_Cab = "CRP"
                        End If
                    ' Unlike the exact code "PED", this prefix path does not consult
                    ' Empresa("WINCE") and always gives "CPC" for "E".
                    Case "PE"
                        If Eor = "E" Then
                            Set_Fic_Cab = "CPC"
                        Else
                            Set_Fic_Cab = "CPP"
                        End If
                    Case "AL", "TI"
                        If Eor = "E" Then
                            Set_Fic_Cab = "CAC"
                        Else
                            Set_Fic_Cab = "CAP"
                        End If
                    Case "FA"
                        If Eor = "E" Then
                            Set_Fic_Cab = "CFC"
                        Else
                            Set_Fic_Cab = "CFP"
                        End If
                    Case Else


                        ' Glo_Tallas is checked only after the two-letter prefixes fail. For
                        ' example, "PX1" with Eor "E" gives "CDCTC" when Glo_Tallas is True and
                        ' "CPC" through the one-letter step when it is False.
                        If Glo_Tallas = True Then
                            If Eor = "E" Then
                                Set_Fic_Cab = "CDCTC"
                            Else
                                Set_Fic_Cab = "CDPTC"
                            End If
                        Else

                            Dim Letra_Pre_Ped_Alb_Fac As String
                            Letra_Pre_Ped_Alb_Fac = Mid(Ddc_o_Doc, 1, 1)
                            Select Case Letra_Pre_Ped_Alb_Fac
                                Case "P"
                                    If Eor = "E" Then
                                        Set_Fic_Cab = "CPC"
                                    Else
                                        Set_Fic_Cab = "CPP"
                                    End If
                                Case "A"
                                    If Eor = "E" Then
                                        Set_Fic_Cab = "CAC"
                                    Else
                                        Set_Fic_Cab = "CAP"
                                    End If
                                Case "F"
                                    If Eor = "E" Then
                                        Set_Fic_Cab = "CFC"
                                    Else
                                        Set_Fic_Cab = "CFP"
                                    End If
                                Case Else
                                    ' An input that matches no rule comes back as it was, so a
                                    ' header name such as "CFC" passes through unchanged.
                                    Set_Fic_Cab = Ddc_o_Doc
                            End Select

                        End If
                End Select
        End Select
    End Function
    ''' <summary>
    ''' Mirrors Set_Fic_Cab for detail tables. It accepts header names or document codes, has no
    ''' empty result for "NOM"/"MOV", and never consults Glo_Tallas.
    ''' </summary>
    Public Function Set_Fic_Det(ByVal Cdc_o_Doc As String, ByVal Eor As String) As String
        If Eor = "6" Then
            Eor = "E"
        End If

        Select Case UCase(Cdc_o_Doc)
            Case "CRC"
                Set_Fic_Det = "DRC"
            ' "PDCAB" is treated like "CPC" here, so a PDCAB header gives "DPC" when
            ' Empresa("WINCE") is false.
            Case "CPC", "PDCAB"
                If Empresa("WINCE") Then
                    Set_Fic_Det = "PDDET"
                Else
                    Set_Fic_Det = "DPC"
                End If
            Case "CAC"
                Set_Fic_Det = "DAC"
            Case "CFC"
                Set_Fic_Det = "DFC"
            Case "CRP"
                Set_Fic_Det = "DRP"
            Case "CPP"
                Set_Fic_Det = "DPP"
            Case "CAP"
                Set_Fic_Det = "DAP"
            Case "CFP"
                Set_Fic_Det = "DFP"
            Case "PRE"
                If Eor = "E" Then
                    Set_Fic_Det = "DRC"
                Else
                    Set_Fic_Det = "DRP"
                End If
            Case "PED"
                If Eor = "E" Then
                    If Empresa("WINCE") Then
                        Set_Fic_Det = "PDDET"
                    Else
                        Set_Fic_Det = "DPC"
                    End If
                Else
                    Set_Fic_Det = "DPP"
                End If
            Case "TIP"
                If Eor = "E" Then
                    If Empresa("WINCE") Then
                        Set_Fic_Det = "PDDET"
                    Else
                        Set_Fic_Det = "DPC"
                    End If
                Else
                    Set_Fic_Det = "DPP"
                End If
            Case "ALB"
                If Eor = "E" Then
                    Set_Fic_Det = "DAC"
                Else
                    Set_Fic_Det = "DAP"
                End If
            Case "TIC"
                If Eor = "E" Then
                    Set_Fic_Det = "DAC"
                Else
                    Set_Fic_Det = "DAP"
                End If
            Case "FAC"
                If Eor = "E" Then
                    Set_Fic_Det = "DFC"
                Else
                    Set_Fic_Det = "DFP"
                End If
            ' These three header names map to their detail names whatever Eor holds.
            Case "CEN"
                Set_Fic_Det = "DEN"
            Case "CRR"
                Set_Fic_Det = "DRR"
            Case "CMO"
                Set_Fic_Det = "DMO"

            Case Else
                Dim Letras_Pre_Ped_Alb_Fac As String
                Letras_Pre_Ped_Alb_Fac = Mid(Cdc_o_Doc, 1, 2)
                Select Case Letras_Pre_Ped_Alb_Fac
                    Case "PR"
                        If Eor = "E" Then
                            Set_Fic_Det = "DRC"
                        Else
                            Set_Fic_Det = "DRP"
                        End If
                    Case "PE"
                        If Eor = "E" Then
                            Set_Fic_Det = "DPC"
                        Else
                            Set_Fic_Det = "DPP"
                        End If
                    Case "AL", "TI"
                        If Eor = "E" Then
                            Set_Fic_Det = "DAC"
                        Else
                            Set_Fic_Det = "DAP"
                        End If
                    Case "FA"
                        If Eor = "E" Then
                            Set_Fic_Det = "DFC"
                        Else
                            Set_Fic_Det = "DFP"
                        End If
                    ' Without a tallas step, an input such as "PX1" goes straight to the
                    ' one-letter rule and gives "DPC" or "DPP".
                    Case Else
                        Dim Letra_Pre_Ped_Alb_Fac As String
                        Letra_Pre_Ped_Alb_Fac = Mid(Cdc_o_Doc, 1, 1)
                        Select Case Letra_Pre_Ped_Alb_Fac
                            Case "P"
                                If Eor = "E" Then
                                    Set_Fic_Det = "DPC"
                                Else
                                    Set_Fic_Det = "DPP"
                                End If
                            Case "A"
                                If Eor = "E" Then
                                    Set_Fic_Det = "DAC"
                                Else
                                    Set_Fic_Det = "DAP"
                                End If
                            Case "F"
                                If Eor = "E" Then
                                    Set_Fic_Det = "DFC"
                                Else
                                    Set_Fic_Det = "DFP"
                                End If
                            Case Else
                                Set_Fic_Det = Cdc_o_Doc
                        End Select
                End Select
        End Select
    End Function


    ''' <summary>
    ''' Unlike the two functions above, this one matches codes case-sensitively and does not map "6"
    ''' to "E". Lower-case "fac" therefore comes back unchanged, and Eor "6" gives "CDPTC".
    ''' </summary>
    Public Function Set_Fic_Cab_Tyc(ByVal Ddc_o_Doc As String, ByVal Eor As String) As String
        Select Case Ddc_o_Doc
            Case "PRE", "PED", "ALB", "TIC", "FAC"
                If Eor = "E" Then
                    Set_Fic_Cab_Tyc = "CDCTC"
                Else
                    Set_Fic_Cab_Tyc = "CDPTC"
                End If
            Case Else
                Set_Fic_Cab_Tyc = Ddc_o_Doc
        End Select
    End Function

    ''' <summary>
    ''' The input is trimmed and upper-cased before matching, so " cfc " gives "E". Any name outside
    ''' both lists gives an empty string, and that includes "CMO", "DMO", "CDCTC" and "CDPTC".
    ''' </summary>
    Public Function Set_Eor(ByVal Fic As String) As String
        Fic = Trim(Fic)
        Select Case UCase(Fic)
            Case "DRC", "DPC", "DAC", "DFC", "CRC", "CPC", "CAC", "CFC", "PDCAB", "PDDET", "DEN", "CEN"
                Set_Eor = "E"
            ' Every name that Set_Fic_Cab or Set_Fic_Det returns for a flag other than "E" appears
            ' in this list, so passing such a result back through here gives "R".
            Case "DRP", "DPP", "DAP", "DFP", "CRP", "CPP", "CAP", "CFP", "DRR", "CRR"
                Set_Eor = "R"

            Case Else
                Set_Eor = ""

        End Select
    End Function
    ''' <summary>
    ''' This helper and the two after it compare against "E" exactly, with no "6" mapping or case
    ''' folding. "6", "e" or an empty flag all select the second name ("CDP", "CPR", "PAG").
    ''' </summary>
    Public Function Set_Cdc_Cdp(ByVal Eor As String) As String

        If Eor = "E" Then
            Set_Cdc_Cdp = "CDC"
        Else
            Set_Cdc_Cdp = "CDP"
        End If
    End Function

    Public Function Set_Car_Cpr(ByVal Eor As String) As String

        If Eor = "E" Then
            Set_Car_Cpr = "CAR"
        Else
            Set_Car_Cpr = "CPR"
        End If
    End Function

    Public Function Set_Cob_Pag(ByVal Eor As String) As String
        If Eor = "E" Then
            Set_Cob_Pag = "COB"
        Else
            Set_Cob_Pag = "PAG"
        End If
    End Function
End Module
