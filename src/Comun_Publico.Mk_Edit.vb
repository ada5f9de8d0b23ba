' Turns a numeric string into display text chosen by a one-character format code. mk_edit parses
' the input through Valor, picks a Format pattern for the code, and can left-pad the result to a
' fixed column width so figures line up. Formato_Numero returns the bare pattern for a code, so
' callers can apply the same pattern elsewhere. For codes D and K, both functions read the decimal
' count from Par("DEC") and Par("DECC"), so that output follows the setting, while the other codes
' are fixed.
Partial Module Comun_Publico

    Public Function mk_edit(ByVal formato As String, ByVal Numero As String, Optional ByVal Espacios As Boolean = False) As String

        Dim X As String
        Dim Num As Double

        Num = Valor(Numero)
        Select Case formato
            Case "N"
                X = Format(Num, "#######")
                ' Padding pattern used throughout: Mid caps the length at the column width, so the
                ' space count never goes below zero, and text longer than the width comes back
                ' whole with no padding. Example for code 1: 1234.5 formats as "1,234.50" under a
                ' comma-grouping, point-decimal culture, which is 8 characters, so 2 spaces give a
                ' 10-wide field.
                If Espacios = True Then X = Space(7 - Len(Mid(X, 1, 7))) & X
            Case "1"
                X = Format(Num, "###,##0.00")
                If Espacios = True Then X = Space(10 - Len(Mid(X, 1, 10))) & X
            Case "Q"
                X = Format(Num, "#,##0.0000")
                If Espacios = True Then X = Space(10 - Len(Mid(X, 1, 10))) & X
            Case "2"
                X = Format(Num, "##0.00")
                If Espacios = True Then X = Space(7 - Len(Mid(X, 1, 7))) & X
            Case "3"
                X = Format(Num, "###,##0.0000")
                If Espacios = True Then X = Space(13 - Len(Mid(X, 1, 13))) & X
            Case "4"
                X = Format(Num, "######0")
                If Espacios = True Then X = Space(7 - Len(Mid(X, 1, 7))) & X
            Case "5"
                X = Format(Num, "##0")
                ' Codes 5, 6, W and 7 pad to their width whether or not Espacios is set.
                X = Space(3 - Len(Mid(X, 1, 3))) & X
            Case "6"
                X = Format(Num, "#0")
                X = Space(2 - Len(Mid(X, 1, 2))) & X
            Case "W"
                X = Format(Num, "00")
                ' "00" forces a leading zero, so 7 gives "07". The result always has at least two
                ' characters, so this pad adds nothing.
                X = Space(2 - Len(Mid(X, 1, 2))) & X
            Case "7"
                X = Format(Num, "###0")
                X = Space(4 - Len(Mid(X, 1, 4))) & X
            Case "8"
                X = Format(Num, "#####0.000")
                If Espacios = True Then X = Space(7 - Len(Mid(X, 1, 7))) & X
            Case "9"
                X = Format(Num, "###,###,##0.00")
                If Espacios = True Then X = Space(14 - Len(Mid(X, 1, 14))) & X
            Case "A"
                X = Format(Num, "#####,##0.00000")
                If Espacios = True Then X = Space(14 - Len(Mid(X, 1, 14))) & X
            Case "B"
                X = Format(Num, "#####,##0.00000000")
                If Espacios = True Then X = Space(17 - Len(Mid(X, 1, 17))) & X
            Case "C"
                ' Codes C and E never pad. "0000.00" keeps four integer digits, so 12.3 gives
                ' "0012.30".
                X = Format(Num, "0000.00")
            Case "D"  'Numero Variables de Decimales
                X = ""
                ' An unrecognised setting falls back to two decimals. Every pattern here is ten
                ' characters long, matching the 10-column pad below.
                Select Case Par("DEC")
                    Case "0" : X = Format(Num, "##,###,##0")
                    Case "1" : X = Format(Num, "####,##0.0")
                    Case "2" : X = Format(Num, "###,##0.00")
                    Case "3" : X = Format(Num, "##,##0.000")
                    Case "4" : X = Format(Num, "#,##0.0000")
                    Case "5" : X = Format(Num, "###0.00000")
                    Case "6" : X = Format(Num, "##0.000000")
                    Case Else : X = Format(Num, "###,##0.00")
                End Select
                If Espacios = True Then X = Space(10 - Len(Mid(X, 1, 10))) & X
            Case "E"
                X = Format(Num, "##0.000000")
            Case "F"
                X = Format(Num, "###,##0.##")
                If Espacios = True Then X = Space(10 - Len(Mid(X, 1, 10))) & X
            Case "G"
                If Num = 0 Then
                    X = ""
                    ' A zero value gives a blank field, ten spaces wide when padded, the same
                    ' width as nonzero values.
                    If Espacios = True Then X = Space(8 + 2) & X
                Else
                    X = Format(Num, "###,##0.00")
                    If Espacios = True Then X = Space(10 - Len(Mid(X, 1, 10))) & X
                End If
            Case "H"
                X = Format(Num, "##,###,##0")
                If Espacios = True Then X = Space(10 - Len(Mid(X, 1, 10))) & X
            Case "I"
                X = Format(Num, "##,###,##0")
                If Espacios = True Then X = Space(10 - Len(Mid(X, 1, 10))) & X
            Case "O"
                ' The pattern has no grouping comma, so any comma in the output is the culture's
                ' decimal separator, and replacing it always gives a point decimal. The length is
                ' capped at 10 but subtracted from 12, so padded output starts with at least two
                ' spaces.
                X = Replace(Format(Num, "########0.####0"), ",", ".")
                If Espacios = True Then X = Space(12 - Len(Mid(X, 1, 10))) & X
            Case "P"
                X = Replace(Format(Num, "########0.#0"), ",", ".")
                If Espacios = True Then X = Space(12 - Len(Mid(X, 1, 10))) & X
            Case "K"  'Numero Variables de Decimales
                X = ""
                ' This uses the same decimal lookup as D but is keyed on DECC and uses wider
                ' patterns. The pad still targets 10 columns, so any result longer than that gets
                ' no spaces.
                Select Case Par("DECC")
                    Case "0" : X = Format(Num, "##,###,###,##0")
                    Case "1" : X = Format(Num, "####,###,##0.0")
                    Case "2" : X = Format(Num, "###,###,##0.00")
                    Case "3" : X = Format(Num, "##,###,##0.000")
                    Case "4" : X = Format(Num, "#,###,##0.0000")
                    Case "5" : X = Format(Num, "###,###0.00000")
                    Case "6" : X = Format(Num, "###,##0.000000")
                    Case Else : X = Format(Num, "###,###,##0.00")
                End Select
                If Espacios = True Then X = Space(10 - Len(Mid(X, 1, 10))) & X
            Case "T" 'SOLO MUESTRA DECIMALES CUANDO HAY ALGO
                ' Zero returns an empty string even when Espacios is set, unlike G, which pads
                ' zero to full width.
                If Num = 0 Then
                    X = ""
                Else
                    X = Format(Num, "###,##0.0000")
                    If Espacios = True Then X = Space(13 - Len(Mid(X, 1, 13))) & X
                End If
            Case "U"
                If Num = 0 Then
                    X = ""
                Else
                    ' Whole numbers drop their decimals: 1500 gives "1,500" while 1500.25 gives
                    ' "1,500.25". The pad caps the length at 11 but targets 13, leaving at least
                    ' two leading spaces.
                    If Num = Int(Num) Then
                        X = Format(Num, "##,###,##0")
                    Else
                        X = Format(Num, "###,##0.00")
                    End If
                    If Espacios = True Then X = Space(13 - Len(Mid(X, 1, 11))) & X
                End If

            Case "V"
                X = Format(Num, "#####,##0.000000")
                If Espacios = True Then X = Space(15 - Len(Mid(X, 1, 15))) & X
            ' An empty code hands back the caller's original string, not the parsed value.
            Case "" : Return Numero
            ' Unknown codes return the parsed number converted to text with no pattern applied.
            Case Else : Return Num
        End Select
        Return X
    End Function

    ''' <summary>
    ''' Returns the pattern for a code, using the same D and K decimal lookups as mk_edit. Codes
    ''' without an entry here, such as Q, B, E, F or T, get the grouped integer pattern
    ''' "##,###,##0".
    ''' </summary>
    Public Function Formato_Numero(ByVal Formato As String) As String
        Select Case Formato
            Case "N" : Return "#######"
            Case "1" : Return "###,##0.00"
            Case "2" : Return "##0.00"
            Case "3" : Return "###,##0.0000"
            Case "4" : Return "######0"
            Case "5" : Return "##0"
            Case "6" : Return "#0"
            Case "7" : Return "###0"
            Case "8" : Return "#####0.000"
            Case "9" : Return "####,###,##0.00"
            Case "A" : Return "#####,##0.00000"
            Case "C" : Return "0000.00"
            Case "D"
                Select Case Par("DEC")
                    Case "0" : Return "##,###,##0"
                    Case "1" : Return "####,##0.0"
                    Case "2" : Return "###,##0.00"
                    Case "3" : Return "##,##0.000"
                    Case "4" : Return "#,##0.0000"
                    Case "5" : Return "###0.00000"
                    Case "6" : Return "##0.000000"
                    Case Else : Return "###,##0.00"
                End Select
            Case "K"
                Select Case Par("DECC")
                    Case "0" : Return "##,###,###,##0"
                    Case "1" : Return "####,###,##0.0"
                    Case "2" : Return "###,###,##0.00"
                    Case "3" : Return "##,###,##0.000"
                    Case "4" : Return "#,###,##0.0000"
                    Case "5" : Return "###,###0.00000"
                    Case "6" : Return "###,##0.000000"
                    Case Else : Return "###,###,##0.00"
                End Select
            Case Else : Return "##,###,##0"
        End Select
    End Function
End Module
