' Turns a value into text according to a mask string. Several masks read compact month-and-year
' codes and expand them to a full date whose day comes from Ultimo_dia. Others re-cut a date
' string by fixed character positions, or rebuild it from a parsed Date. Any other mask is passed
' to Format, and with no mask the value is cut or right-padded with spaces to Longitud characters.
' Date branches that slice by position expect text laid out as dd/mm/yyyy.
Partial Module Comun_Publico

    ''' <summary>
    ''' Txt is read with Mid at fixed offsets, so it is handled through its string form; Mascara
    ''' picks the branch, and Longitud matters only in the generic-mask and no-mask paths.
    ''' </summary>
    Public Function formato(ByVal Txt As Object, Optional ByVal Mascara As String = "", Optional ByVal Longitud As Short = 0) As String
        Dim Literal As String
        Dim x As Short
        Dim Mes, D, Año As String
        Dim Fecha As Date
        Dim vTmp As String
        formato = ""
        Mes = "" : D = "" : Año = ""
        ' An empty value becomes " " when a width is requested, so later padding yields blanks;
        ' otherwise it becomes "0", so numeric masks still produce a number.
        If Nada(Txt, False) Then
            If Not Longitud = 0 Then
                Txt = " "
            Else
                Txt = "0"
            End If
        End If
        If Not Nada(Mascara, False) Then
            ' Characters 1-2 pick the month from the table below and characters 3-4 give the year
            ' with "20" in front; e.g. "UL24" gives Mes "07", Año "2024" and the text
            ' Ultimo_dia("07","2024") & "/07/2024". A code not in the table leaves Mes empty.
            If Mascara = "NNAA" Then
                Año = "20" & Mid(Txt, 3, 2)
                Select Case Mid(Txt, 1, 2)
                    Case "AN"
                        Mes = "01"
                    Case "EB"
                        Mes = "02"
                    Case "AR"
                        Mes = "03"
                    Case "PR"
                        Mes = "04"
                    Case "AY"
                        Mes = "05"
                    Case "UN"
                        Mes = "06"
                    Case "UL"
                        Mes = "07"
                    Case "GO"
                        Mes = "08"
                    Case "EP"
                        Mes = "09"
                    Case "CT"
                        Mes = "10"
                    Case "OV"
                        Mes = "11"
                    Case "EC"
                        Mes = "12"
                End Select
                D = Ultimo_dia(Mes, Año)
                Txt = D & "/" & Mes & "/" & Año
                ' The rebuilt text is returned only if IsDate accepts it; otherwise the result is
                ' an empty string.
                If IsDate(Txt) Then
                    formato = CStr(Txt)
                Else
                    formato = ""
                End If
            ElseIf Mascara = "MMMAA" Then
                ' Same scheme, with a three-letter code at characters 1-3 and the year at 4-5;
                ' only the twelve listed codes set Mes, e.g. "OCT23" gives month "10" and year
                ' "2023".
                Año = "20" & Mid(Txt, 4, 2)
                Select Case Mid(Txt, 1, 3)
                    Case "JAN"
                        Mes = "01"
                    Case "FEB"
                        Mes = "02"
                    Case "MAR"
                        Mes = "03"
                    Case "APR"
                        Mes = "04"
                    Case "MAY"
                        Mes = "05"
                    Case "JUN"
                        Mes = "06"
                    Case "JUL"
                        Mes = "07"
                    Case "AGO"
                        Mes = "08"
                    Case "SEP"
                        Mes = "09"
                    Case "OCT"
                        Mes = "10"
                    Case "NOV"
                        Mes = "11"
                    Case "DEC"
                        Mes = "12"
                End Select
                D = Ultimo_dia(Mes, Año)
                Txt = D & "/" & Mes & "/" & Año
                If IsDate(Txt) Then
                    formato = CStr(Txt)
                Else
                    formato = ""
                End If
            ElseIf Mascara = "AAMM" Then
                Año = "20" & Mid(Txt, 1, 2)
                Mes = Mid(Txt, 3, 2)
                ' Month "00" or non-digits give Val 0, so the result is "" without calling
                ' Ultimo_dia; e.g. "2402" yields the last day of February 2024 followed by
                ' "/02/2024".
                If Val(Mes) <> 0 Then
                    D = Ultimo_dia(Mes, Año)
                    Txt = D & "/" & Mes & "/" & Año
                    If IsDate(Txt) Then
                        formato = CStr(Txt)
                    Else
                        formato = ""
                    End If
                Else
                    formato = ""
                End If
            ElseIf Mascara = "FECHA-dd/mm/yy" Or Mascara = "FECHA-DD/MM/YY" _
           Or Mascara = "FECHA-dd/mm/aa" Or Mascara = "FECHA-DD/MM/AA" Then
                ' Position 9 holds the last two year digits of dd/mm/yyyy text, so "05/03/2024"
                ' becomes "05/03/24".
                If IsDate(Txt) Then
                    formato = Mid(Txt, 1, 2) & "/" & Mid(Txt, 4, 2) & "/" & Mid(Txt, 9, 2)
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "FECHA-MMAAAA" Then
                ' These FECHA- branches take the month from positions 4-5 and the year from 7-10
                ' or 9-10 with no IsDate check; "05/03/2024" gives "032024", "03/2024", "03-24",
                ' "24/03" and "03/24" respectively.
                Año = Mid(Txt, 7, 4)
                Mes = Mid(Txt, 4, 2)
                Txt = Mes & Año
                formato = Txt
            ElseIf Mascara = "FECHA-MM/AAAA" Then
                Año = Mid(Txt, 7, 4)
                Mes = Mid(Txt, 4, 2)
                Txt = Mes & "/" & Año
                formato = Txt
            ElseIf Mascara = "FECHA-MM-AA" Then
                Año = Mid(Txt, 9, 2)
                Mes = Mid(Txt, 4, 2)
                Txt = Mes & "-" & Año
                formato = Txt
            ElseIf Mascara = "FECHA-AA/MM" Then
                Año = Mid(Txt, 9, 2)
                Mes = Mid(Txt, 4, 2)
                Txt = Año & "/" & Mes
                formato = Txt
            ElseIf Mascara = "FECHA-MM/AA" Then
                Año = Mid(Txt, 9, 2)
                Mes = Mid(Txt, 4, 2)
                Txt = Mes & "/" & Año
                formato = Txt
            ElseIf Mascara = "FECHA-dd/mm/yyyy" Or Mascara = "FECHA-DD/MM/YYYY" _
           Or Mascara = "FECHA-dd/mm/aaaa" Or Mascara = "FECHA-DD/MM/AAAA" Then
                If IsDate(Txt) Then
                    formato = Mid(Txt, 1, 2) & "/" & Mid(Txt, 4, 2) & "/" & Mid(Txt, 7, 4)
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "MMAAAA" Then
                ' Month is at characters 1-2 and the four-digit year at 3-6, e.g. "022024"; month
                ' 0 again returns "".
                Año = Mid(Txt, 3, 4)
                Mes = Mid(Txt, 1, 2)
                If Val(Mes) <> 0 Then
                    D = Ultimo_dia(Mes, Año)
                    Txt = D & "/" & Mes & "/" & Año
                    If IsDate(Txt) Then
                        formato = CStr(Txt)
                    Else
                        formato = ""
                    End If
                Else
                    formato = ""
                End If
            ElseIf Mascara = "AAAA-MM-DD" Then
                ' Reorders year-first text into day/month/year, so "2024-03-05" becomes
                ' "05/03/2024" when IsDate accepts it.
                Año = Mid(Txt, 1, 4)
                Mes = Mid(Txt, 6, 2)
                D = Mid(Txt, 9, 2)
                Txt = D & "/" & Mes & "/" & Año
                If IsDate(Txt) Then
                    formato = CStr(Txt)
                Else
                    formato = ""
                End If
            ElseIf UCase(Mascara) = "AA-MM-DD" Or UCase(Mascara) = "AA/MM/DD" _
           Or UCase(Mascara) = "YY-MM-DD" Or UCase(Mascara) = "YY/MM/DD" Then
                ' Builds day/month/year text from a two-digit-year input before parsing, e.g.
                ' "24-03-05" becomes "05/03/2024"; CDate follows the current culture, and the
                ' output joins the parsed day, month and four-digit year with no separators.
                vTmp = Mid(Txt, 7, 2) & "/" & Mid(Txt, 4, 2) & "/20" & Mid(Txt, 1, 2)
                If IsDate(vTmp) Then
                    Fecha = CDate(vTmp)
                    formato = Format(Fecha.Day, "00") & Format(Fecha.Month, "00") & Format(Fecha.Year, "0000")
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "MMDDAA" Or Mascara = "MMDDYY" Or Mascara = "mmddaa" Or Mascara = "MMDDAA" Then
                ' Swaps the first two pairs, so "030524" becomes "05/03/2024" before the same
                ' parse-and-rebuild as the branch above.
                vTmp = Mid(Txt, 3, 2) & "/" & Mid(Txt, 1, 2) & "/20" & Mid(Txt, 5, 2)
                If IsDate(vTmp) Then
                    Fecha = CDate(vTmp)
                    formato = Format(Fecha.Day, "00") & Format(Fecha.Month, "00") & Format(Fecha.Year, "0000")
                Else
                    formato = Txt
                End If
            ElseIf UCase(Mascara) = "MM/DD/AAAA" Then
                If IsDate(Txt) Then
                    Fecha = CDate(Txt)
                    formato = Format(Fecha.Month, "00") & "/" & Format(Fecha.Day, "00") & "/" & Format(Fecha.Year, "0000")
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "ymmdd" Or Mascara = "YMMDD" Then
                If IsDate(Txt) Then
                    Fecha = CDate(Txt)
                    ' The year is written as an offset from 2010: 2015-03-05 gives "50305", while
                    ' from 2020 the offset takes two digits, e.g. 2024-03-05 gives "140305".
                    formato = Format(Fecha.Year - 2010, "0") & Format(Fecha.Month, "00") & Format(Fecha.Day, "00")
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "ddmmyy" Or Mascara = "DDMMYY" Or Mascara = "ddmmaa" Or Mascara = "DDMMAA" Then
                ' Positional slicing of dd/mm/yyyy text: "05/03/2024" gives "050324" here, and the
                ' next four branches give "05/03/24", "20240305", "2024-03-05" and "240305".
                If IsDate(Txt) Then
                    formato = Mid(Txt, 1, 2) & Mid(Txt, 4, 2) & Mid(Txt, 9, 2)
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "dd/mm/yy" Or Mascara = "DD/MM/YY" Or Mascara = "dd/mm/aa" Or Mascara = "DD/MM/AA" Then
                If IsDate(Txt) Then
                    formato = Mid(Txt, 1, 2) & "/" & Mid(Txt, 4, 2) & "/" & Mid(Txt, 9, 2)
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "yyyymmdd" Or Mascara = "YYYYMMDD" Or Mascara = "aaaammdd" Or Mascara = "AAAAMMDD" Then
                If IsDate(Txt) Then
                    formato = Mid(Txt, 7, 4) & Mid(Txt, 4, 2) & Mid(Txt, 1, 2)
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "yyyy-mm-dd" Or Mascara = "aaaa-mm-dd" Then
                If IsDate(Txt) Then
                    formato = Mid(Txt, 7, 4) & "-" & Mid(Txt, 4, 2) & "-" & Mid(Txt, 1, 2)
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "yymmdd" Or Mascara = "YYMMDD" Or Mascara = "aammdd" Or Mascara = "AAMMDD" Then
                If IsDate(Txt) Then
                    formato = Mid(Txt, 9, 2) & Mid(Txt, 4, 2) & Mid(Txt, 1, 2)
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "dd/mm/yyyy" Or Mascara = "DD/MM/YYYY" _
                Or Mascara = "dd/mm/aaaa" Or Mascara = "DD/MM/AAAA" Then
                ' Parsing with CDate and rebuilding with Format pads one-digit parts, so this
                ' branch and the next one also accept text such as "5/3/2024", unlike the sliced
                ' branches.
                If IsDate(Txt) Then
                    Fecha = CDate(Txt)
                    formato = Format(Fecha.Day, "00") & "/" & Format(Fecha.Month, "00") & "/" & Format(Fecha.Year, "0000")
                Else
                    formato = Txt
                End If
            ElseIf Mascara = "ddmmyyyy" Or Mascara = "DDMMYYYY" Or Mascara = "ddmmaaaa" Or Mascara = "DDMMAAAA" Then
                If IsDate(Txt) Then
                    Fecha = CDate(Txt)
                    formato = Format(Fecha.Day, "00") & Format(Fecha.Month, "00") & Format(Fecha.Year, "0000")
                Else
                    formato = Txt
                End If
            Else
                ' Only exact mask strings reach the date branches, and most comparisons are
                ' case-sensitive, so a case variant of a date mask falls through to this generic
                ' Format path.
                If Nada(Txt, False) Then
                    Txt = " "
                End If
                ' Strips "COBOL", formats with the rest, then drops every comma and period, so no
                ' separator survives whichever decimal symbol the culture uses; e.g. "COBOL000.00"
                ' with 12.5 gives "012.50" and then "01250". This path skips the Longitud padding.
                If Mid(Mascara, 1, 5) = "COBOL" Then
                    Mascara = Mid(Mascara, 6, Len(Mascara))
                    vTmp = Format(Txt, Mascara)
                    Literal = vTmp
                    vTmp = ""
                    For x = 1 To Len(Literal)
                        If Mid(Literal, x, 1) <> "," And Mid(Literal, x, 1) <> "." Then
                            vTmp = vTmp & Mid(Literal, x, 1)
                        End If
                    Next x
                Else
                    If IsNumeric(Txt) Then
                        ' Val reads only a period as the decimal separator and stops at the first
                        ' character it cannot use, so a decimal comma is read as a period.
                        vTmp = Format(Val(Replace(Txt, ",", ".")), Mascara)
                    Else
                        vTmp = Format(Txt, Mascara)
                    End If
                    ' A nonzero Longitud pads on the left with spaces to right-align the text, and
                    ' longer results are not cut; e.g. "12.50" with Longitud 8 becomes "   12.50".
                    If Longitud Then
                        If Not (Len(vTmp) = Longitud) Then
                            If (Longitud - Len(vTmp) > 0) Then
                                vTmp = Space(Longitud - Len(vTmp)) & vTmp
                            End If
                        End If
                    End If
                End If
                formato = vTmp
            End If
        Else
            If Nada(Txt, False) Then
                Txt = " "
            End If
            ' With no mask the text is cut to Longitud and padded on the right, so "ABC" with 5
            ' gives "ABC  " and "ABCDEFG" gives "ABCDE"; with Longitud 0 the result is "".
            Txt = Mid(Txt, 1, Longitud)
            vTmp = Txt & Space(Longitud - Len(Txt))
            formato = vTmp
        End If
    End Function

End Module
