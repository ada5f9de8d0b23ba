' Turns loosely typed day-month-year text into a two-digit day, two-digit month and four-digit
' year joined by slashes, screens keystroke codes for numeric and date fields, detects selection
' operators and splits strings into fields. Both date builders share one digit-grouping pass: two
' digits for the day, two for the month and the rest for the year, where a separator pads a
' one-digit group. The splitters walk the text one character at a time and keep a nesting depth
' from parentheses or quote qualifiers, so a new field starts only at a separator found at depth
' zero. Each splitter returns its fields from index 1 and leaves index 0 unused.
Imports System.Text

Partial Module Comun_Publico



    ''' <summary>
    ''' Builds a dd/mm/yyyy string from free text and returns "" unless IsDate accepts the result,
    ''' so callers get either a checked date string or an empty one.
    ''' </summary>
    Function mk_fec(Tira)
        Dim Wrk, Wrk1, Wrk2, Wrk3, Wf As String
        Dim i, Contador As Int16
        If Nada(Tira, True) Then : mk_fec = "" : Exit Function : End If
        ' Removing # lets a VB date literal such as #5/3/24# go through the same digit scan.
        Tira = Replace(Tira, "#", "")

        Wrk1 = "" : Wrk2 = "" : Wrk3 = ""
        Contador = Len(Tira)
        ' Digits fill the day until it has two, then the month until it has two, and every later
        ' digit goes to the year. With "5/3/24" the scan gives day "05", month "03" and year "24";
        ' with "050324" it gives the same groups without any separators.
        For i = 1 To Contador
            Wrk = Mid(Tira, i, 1)
            If IsNumeric(Wrk) Then
                If Len(Wrk1) < 2 Then
                    Wrk1 = Wrk1 & Wrk
                Else
                    If Len(Wrk2) < 2 Then
                        Wrk2 = Wrk2 & Wrk
                    Else
                        Wrk3 = Wrk3 & Wrk
                    End If
                End If
            Else
                ' Padding a one-digit group at a separator makes it two long, so the next digits
                ' move on to the following group instead of joining this one.
                If Len(Wrk1) = 1 Then : Wrk1 = "0" & Wrk1 : End If
                If Len(Wrk2) = 1 Then : Wrk2 = "0" & Wrk2 : End If
                If Len(Wrk3) = 1 Then : Wrk3 = "0" & Wrk3 : End If
            End If
        Next
        ' Text can end without a separator, so day and month are padded here too; the year is
        ' handled by the steps below.
        If Len(wrk1) = 1 Then Wrk1 = "0" & Wrk1
        If Len(wrk2) = 1 Then Wrk2 = "0" & Wrk2
        ' Years longer than four digits keep their first four, and a three-digit year keeps its
        ' first two, so "202" becomes "20" and then "2020".
        If Len(wrk3) > 4 Then
            wrk3 = Mid(Wrk3, 1, 4)
        ElseIf Len(wrk3) = 3 Then
            wrk3 = Mid(Wrk3, 1, 2)
        End If
        ' Short nonzero years pivot at 50: "24" becomes "2024", "75" becomes "1975", and a single
        ' "5" is zero-padded to "2005".
        If Len(wrk3) < 4 Then
            If Val(wrk3) Then
                If val(wrk3) < 50 Then
                    Wrk = "" : For i = 1 To 2 - Len(wrk3) : Wrk = Wrk & "0" : Next
                    wrk3 = "20" & Wrk & wrk3
                Else
                    Wrk = "" : For i = 1 To 2 - Len(wrk3) : Wrk = Wrk & "0" : Next
                    wrk3 = "19" & Wrk & wrk3
                End If
            ElseIf wrk3 = "00" Then
                wrk3 = "2000"
            End If
        End If
        ' A missing month or year is taken from today's date, so "12" alone yields day 12 of the
        ' current month and year.
        If wrk2 = "" Then wrk2 = Format(DateAndTime.Month(Date.Today), "00")
        If wrk3 = "" Then wrk3 = Format(DateAndTime.Year(Date.Today), "0000")
        Wf = Wrk1 & "/" & Wrk2 & "/" & wrk3
        ' The result depends on Nada for both the input and the built string, and then on IsDate.
        If Not Nada(Tira, False) And Not Nada(Wf, False) Then
            wrk = Wf
            If Not IsDate(wrk) Then wrk = ""
        Else
            wrk = ""
        End If
        mk_fec = wrk
    End Function
    ''' <summary>
    ''' Uses the same splitting as mk_fec, but without # stripping. An invalid
    ''' date is repaired instead of rejected when the month is valid.
    ''' </summary>
    Function mk_fec_ado(Tira As String)
        Dim Wrk, Wrk1, Wrk2, Wrk3, Wf As String
        Dim i, Contador As Int16
        Wrk1 = "" : Wrk2 = "" : Wrk3 = ""
        Contador = Len(Tira)
        For i = 1 To Contador
            Wrk = Mid(Tira, i, 1)
            If IsNumeric(Wrk) Then
                If Len(Wrk1) < 2 Then
                    Wrk1 = Wrk1 & Wrk
                Else
                    If Len(Wrk2) < 2 Then
                        Wrk2 = Wrk2 & Wrk
                    Else
                        Wrk3 = Wrk3 & Wrk
                    End If
                End If
            Else
                If Len(Wrk1) = 1 Then : Wrk1 = "0" & Wrk1 : End If
                If Len(Wrk2) = 1 Then : Wrk2 = "0" & Wrk2 : End If
                If Len(Wrk3) = 1 Then : Wrk3 = "0" & Wrk3 : End If
            End If
        Next
        If Len(Wrk1) = 1 Then Wrk1 = "0" & Wrk1
        If Len(Wrk2) = 1 Then Wrk2 = "0" & Wrk2
        ' A single-line Else If: five or more year digits keep the first four, and exactly three
        ' keep the first two.
        If Len(Wrk3) > 4 Then Wrk3 = Mid(Wrk3, 1, 4) Else If Len(Wrk3) = 3 Then Wrk3 = Mid(Wrk3, 1, 2)
        ' Here "00" becomes "2000" before the pivot step, which then skips it because its length
        ' is 4.
        If Wrk3 = "00" Then Wrk3 = "2000"
        If Len(Wrk3) < 4 And val(Wrk3) Then
            If val(Wrk3) < 50 Then
                Wrk = "" : For i = 1 To 2 - Len(Wrk3) : Wrk = Wrk & "0" : Next
                Wrk3 = "20" & Wrk & Wrk3
            Else
                Wrk = "" : For i = 1 To 2 - Len(Wrk3) : Wrk = Wrk & "0" : Next
                Wrk3 = "19" & Wrk & Wrk3
            End If
        End If
        If Wrk2 = "" Then Wrk2 = Format(DateAndTime.Month(Date.Today), "00")
        If Wrk3 = "" Then Wrk3 = Format(DateAndTime.Year(Date.Today), "0000")
        Wf = Wrk1 & "/" & Wrk2 & "/" & Wrk3
        ' When IsDate rejects the string but the month is 1 to 12, the day is replaced with
        ' Ultimo_dia(month, year), and the rebuilt string is not passed through IsDate again. A
        ' month outside 1 to 12 empties the result.
        If Not IsDate(Wf) Then
            If Wrk2 < 1 Or Wrk2 > 12 Then
                Wf = ""
            Else
                wrk1 = Ultimo_dia(Wrk2, Wrk3)
                Wf = Wrk1 & "/" & Wrk2 & "/" & Wrk3
            End If
        End If
        If Not Nada(Tira, False) And Not Nada(Wf, False) Then
            ' With SqlServer set the dd/mm/yyyy text is returned as is; otherwise it is reordered
            ' by fixed positions, so "05/03/2024" becomes "2024-03-05". These positions rely on
            ' the two-digit day and month built above.
            If SqlServer Then
                mk_fec_ado = Wf
            Else
                mk_fec_ado = Mid(Wf, 7, 4) & "-" & Mid(Wf, 4, 2) & "-" & Mid(Wf, 1, 2)
            End If
        Else
            mk_fec_ado = ""
        End If

    End Function



    ''' <summary>
    ''' Keystroke filter by character code: digits 48-57, backspace 8, enter 13, comma 44, space 32
    ''' and minus 45 always pass. Selection mode also allows ':' 58, '&lt;' 60, '&gt;' 62 and '|'
    ''' 124.
    ''' </summary>
    Function Numerico(ByVal key As Int16, ByVal Selecc As Boolean) As Boolean
        If Selecc Then
            If (key >= 48 And key <= 57) Or (key = 8) Or (key = 13) Or (key = 58) Or (key = 62) Or (key = 60) Or (key = 44) Or (key = 32) Or (key = 45) Or (key = 124) Then
                Numerico = True
            Else
                Numerico = False
            End If
        Else
            'PUNTOS O COMAS 
            If (key >= 48 And key <= 57) Or (key = 8) Or (key = 13) Or (key = 44) Or (key = 32) Or (key = 45) Then
                Numerico = True
            Else
                Numerico = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Date keystroke filter: digits, backspace, enter, comma, period 46 and slash 47 always pass.
    ''' Selection mode adds ':', '&lt;', '&gt;', space and '|', but not minus.
    ''' </summary>
    Function Fecha(ByVal key As Int16, ByVal Selecc As Boolean) As Boolean
        If Selecc Then
            If (key >= 48 And key <= 57) Or (key = 8) Or (key = 13) Or (key = 58) Or (key = 62) Or (key = 60) Or (key = 46) Or (key = 47) Or (key = 44) Or (key = 32) Or (key = 124) Then
                Fecha = True
            Else
                Fecha = False
            End If
        Else
            If (key >= 48 And key <= 57) Or (key = 8) Or (key = 13) Or (key = 44) Or (key = 46) Or (key = 47) Then
                Fecha = True
            Else
                Fecha = False
            End If
        End If
    End Function

    ''' <summary>
    ''' True when any of * : &lt; &gt; = | ? appears anywhere in the text; the searches stop at the
    ''' first match found.
    ''' </summary>
    Function wilcard(ByVal Tira As String) As Boolean
        Dim i As Int16 = 0
        ' With the 10000-character cap, any position InStr returns fits in the Int16 i. Longer
        ' text returns False without being searched.
        If Len(Tira) > 10000 Then
            wilcard = False
        Else
            i = InStr(1, Tira, "*", CompareMethod.Text)
            If i = 0 Then i = InStr(1, Tira, ":", CompareMethod.Text)
            If i = 0 Then i = InStr(1, Tira, "<", CompareMethod.Text)
            If i = 0 Then i = InStr(1, Tira, ">", CompareMethod.Text)
            If i = 0 Then i = InStr(1, Tira, "=", CompareMethod.Text)
            If i = 0 Then i = InStr(1, Tira, "|", CompareMethod.Text)
            If i = 0 Then i = InStr(1, Tira, "?", CompareMethod.Text)
            If i > 0 Then wilcard = True Else wilcard = False
        End If
    End Function


    ''' <summary>
    ''' Splits text into top-level parenthesised groups; outer parentheses are removed and inner
    ''' ones kept.
    ''' </summary>
    Function Get_Partes(Txt As String) As String()
        Dim Wrk As String
        Dim tira As String()
        ReDim tira(0)
        'QUITAMOS LOS INTROS Y EL RETORNO DE CARRO
        If InStr(Txt, vbCrLf) > 0 Then
            ' Every CR and every LF is removed, not only CRLF pairs, but only when a CRLF is
            ' present and the text has no FUN-ASIGNACION=MENSAJE marker.
            If InStr(Txt, "FUN-ASIGNACION=MENSAJE") = 0 Then
                'N conviene para los asientos contables no estructurados
                Txt = Replace(Txt, vbCr, "") 'RETORNO DE CARRO (IGUAL QUE VBCRLF)
                Txt = Replace(Txt, vbLf, "") 'INTRO (IGUAL QUE VBCRLF)
            End If
        End If
        'SI NO HAY PARENTESIS SE SALE
        If InStr(Txt, "(") = 0 And InStr(Txt, ")") = 0 Then
            ' Text without any parenthesis comes back untrimmed as the single element at index 1.
            ReDim tira(1)
            tira(1) = Txt
            Get_Partes = tira : Exit Function
        End If
        '************************************************************************************************************************
        'Quitamos
        '((JLKJ))
        '->
        '(JLKJ)
        'ESTO OCURRE SI LLAMMOS A ESTA FUNCION DOS VECES CON LA MISMA TIRA
        '**********************************************************************************************************
        Txt = Trim(Txt)
        ' Text not starting with "(" is wrapped in one pair. Then each outer layer of "((...))"
        ' longer than four characters is removed, so "((A))" becomes "(A)" and the loop stops.
        Do
            If Mid(Txt, 1, 1) <> "(" Then Txt = "(" & Txt & ")"
            If (Len(Txt) > 4) Then
                If Mid(Txt, 1, 2) = "((" And Mid(Txt, Len(Txt) - 1, 2) = "))" Then
                    Txt = Mid(Txt, 2, Len(Txt) - 2)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop


        '*********************************************************************************************************
        Dim Char2 As String
        Dim Cont As Int16 = 0
        Dim Cont2 As Int16 = 0
        ' Cont2 is the depth and Cont the current element. Tracing "(A)|(B)" gives elements "A",
        ' "|" and "B": the outermost "(" and ")" of each group are dropped, and a top-level "|"
        ' becomes an element of its own because the next character opens another element.
        For i = 1 To Len(Txt)
            Char2 = Mid(Txt, i, 1)
            If Char2 = "|" And Cont2 = 0 Then
                Cont = Cont + 1
                ReDim Preserve tira(Cont)
            Else
                If Cont2 = 0 And Char2 <> " " And Char2 <> "" Then
                    ' A non-space character other than "(" at depth zero starts an element and
                    ' raises the depth. The text after it then stays in that element until a ")"
                    ' brings the depth back to zero.
                    If Char2 <> "(" Then Cont2 = Cont2 + 1
                    Cont = Cont + 1
                    ReDim Preserve tira(Cont)
                End If
                If Char2 = "(" Then
                    Cont2 = Cont2 + 1
                    If Cont2 = 1 Then Char2 = ""
                End If
                If Char2 = ")" And Cont2 > 0 Then
                    Cont2 = Cont2 - 1
                    If Cont2 = 0 Then Char2 = ""
                End If
                ' Spaces between top-level groups are dropped; spaces inside a group are kept.
                If Cont2 = 0 And Char2 = " " Then Char2 = ""
            End If
            tira(Cont) = tira(Cont) & Char2
        Next
        Get_Partes = tira
    End Function

    ''' <summary>
    '''Separamos los campos específicos que tiene una query de loockup
    '''</summary>
    ''' <param name="Txt">Cadena de caracteres de la query</param>
    ''' <remarks>En la cadena, el tratamiento es el siguiente:
    ''' (uno (dos)) + (tres) + (cuarto (q (w)))
    ''' ('uno (dos)' 'tres' 'cuarto (q (w))')
    ''' Es decir separamos usando los paréntesis (y con ) al cerrarlos</remarks>
    Function Get_Campos_OK(Txt As String) As String()
        ' Splits on "|" at parenthesis depth zero and keeps the parentheses in the field text, so
        ' "a(b|c)|d" gives "a(b|c)" and "d".
        Dim Campos(0) As String
        ' Empty input still returns two elements, with "" at index 1.
        If Txt = "" Then
            ReDim Campos(1)
            Campos(1) = ""
            Get_Campos_OK = Campos : Exit Function
        End If
        Dim Char2 As String
        Dim Cont As Int16 = 0 'NÚMERO DE ARRAY
        Dim Cont2 As Int16 = 0 'ANIDAMIENTO
        Dim J As Integer
        For j = 0 To Len(Txt)
            ' Position 0 stands for a synthetic "|" that moves Cont to 1 before the first real
            ' character, which is why fields start at index 1.
            If j = 0 Then
                Char2 = "|"
            Else
                Char2 = Mid(Txt, j, 1)
            End If
            If Char2 = "(" Then
                Cont2 = Cont2 + 1
                ' A parenthesis after a backslash adds and then removes the same step, so the
                ' depth does not change and the character is kept.
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 - 1
                End If
            ElseIf Char2 = ")" Then
                Cont2 = Cont2 - 1
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then  'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 + 1
                End If
            ElseIf Char2 = "|" Then
                ' A "|" after a backslash is kept as text together with the backslash, so "a\|b"
                ' stays a single field "a\|b".
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'ESCAPAMOS EL | CUANDO ESTA ENMEDIO DE LA COLUMNA
                    Campos(Cont) = Campos(Cont) & Char2
                    Char2 = ""
                End If
            End If
            ' An unmatched ")" makes the depth negative, and after that no "|" splits the text.
            If Char2 = "|" And Cont2 = 0 Then
                Cont = Cont + 1
                ReDim Preserve Campos(Cont)
            Else
                Campos(Cont) = Campos(Cont) & Char2
            End If
        Next
        Get_Campos_OK = Campos
    End Function

    ''' <summary>
    '''Separamos los campos específicos que tiene una query de loockup
    '''</summary>
    ''' <param name="Txt">Cadena de caracteres de la query</param>
    ''' <remarks>En la cadena, el tratamiento es el siguiente:
    ''' (uno (dos)) + (tres) + (cuarto (q (w)))
    ''' ('uno (dos)' 'tres' 'cuarto (q (w))')
    ''' Es decir separamos usando los paréntesis (y con ) al cerrarlos</remarks>
    Function Get_Campos(Optional Txt As String = "") As String()
        ' Same splitting as Get_Campos_OK, built with StringBuilders and copied to a String array
        ' at the end.
        Dim Auxili As New StringBuilder
        Dim Campos(0) As System.Text.StringBuilder
        Dim Campos2() As String
        ' Empty input returns two elements, both Nothing, not "".
        If Txt = "" Then
            ReDim Campos2(1)
            Return Campos2
        End If
        Dim Cont As Int16 = 0
        Dim Cont2 As Int16 = 0
        For j = 0 To Len(Txt)
            ' Auxili is reused: it is cleared each pass and holds only the current character, or
            ' nothing once an escaped "|" has been moved into the field.
            Auxili.Clear()
            If j = 0 Then
                Auxili = Auxili.Append("|")
            Else
                Auxili = Auxili.Append(Mid(Txt, j, 1))
            End If
            If Auxili.ToString = "(" Then
                Cont2 = Cont2 + 1
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 - 1
                End If
            ElseIf Auxili.ToString = ")" Then
                Cont2 = Cont2 - 1
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then  'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 + 1
                End If
            ElseIf Auxili.ToString = "|" Then
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'ESCAPAMOS EL | CUANDO ESTA ENMEDIO DE LA COLUMNA
                    Campos(Cont) = Campos(Cont).Append(Auxili.ToString)
                    Auxili.Clear()
                End If
            End If
            If Auxili.ToString = "|" And Cont2 = 0 Then
                Cont = Cont + 1
                ReDim Preserve Campos(Cont)
                ' Each split creates a fresh builder; the synthetic "|" at position 0 creates the
                ' first one, so the unallocated Campos(0) is never appended to.
                Campos(Cont) = New StringBuilder()
            Else
                Campos(Cont) = Campos(Cont).Append(Auxili.ToString)
            End If
        Next
        ' Index 0 of the result stays Nothing, and indices 1 onward receive the field texts.
        ReDim Campos2(UBound(Campos))
        For j = 1 To UBound(Campos)
            Campos2(j) = Campos(j).ToString()
        Next
        Get_Campos = Campos2
    End Function


    ''' <summary>
    ''' Splits delimited text on a one-character separator. Each qualifier character toggles between
    ''' quoted and unquoted and is dropped from the output, so with ";" and a double quote,
    ''' a;"b;c";d gives "a", "b;c" and "d".
    ''' </summary>
    Function Get_Campos_Csv(ByVal Txt As String, ByVal Separador As String, ByVal Calificador As String) As String()
        Dim Campos() As String
        Dim cont As Int16 = 1
        Dim Char2 As String
        ' Fields start at index 1 with no synthetic separator, so empty input returns an array
        ' whose index 1 is Nothing.
        ReDim Campos(1)
        Dim Cont2 As Int16 = 0          'ANIDAMIENTO DE CAMPOS; CALIFICADOR
        Dim j As Integer
        For j = 1 To Len(Txt)
            Char2 = Mid(Txt, j, 1)
            If Char2 = Calificador Then
                If Cont2 = 0 Then
                    Cont2 = Cont2 + 1
                Else
                    Cont2 = Cont2 - 1
                End If
            End If
            ' Char2 is one character, so a separator longer than one character never splits
            ' anything.
            If Char2 = Separador And Cont2 = 0 Then
                cont = cont + 1
                ReDim Preserve Campos(cont)
            Else
                If Char2 <> Calificador Then
                    Campos(cont) = Campos(cont) & Char2
                End If
            End If
        Next
        Get_Campos_Csv = Campos
    End Function

    ''' <summary>
    ''' Same walk as Get_Campos_OK with a comma as separator, so "f(a,b),c" gives "f(a,b)" and "c";
    ''' a backslash-escaped comma stays in the field along with its backslash.
    ''' </summary>
    Function Get_Campos_Coma(Txt As String) As String()
        Dim Campos(0) As String
        If Txt = "" Then
            ReDim Campos(1)
            Campos(1) = ""
            Get_Campos_Coma = Campos : Exit Function
        End If
        Dim Char2 As String
        Dim Cont As Int16 = 0 'NÚMERO DE ARRAY
        Dim Cont2 As Int16 = 0 'ANIDAMIENTO
        Dim J As Integer
        For j = 0 To Len(Txt)
            If j = 0 Then
                Char2 = ","
            Else
                Char2 = Mid(Txt, j, 1)
            End If
            If Char2 = "(" Then
                Cont2 = Cont2 + 1
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 - 1
                End If
            ElseIf Char2 = ")" Then
                Cont2 = Cont2 - 1
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then  'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 + 1
                End If
            ElseIf Char2 = "," Then
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'ESCAPAMOS LA , CUANDO ESTA ENMEDIO DE LA COLUMNA
                    Campos(Cont) = Campos(Cont) & Char2
                    Char2 = ""
                End If
            End If
            If Char2 = "," And Cont2 = 0 Then
                Cont = Cont + 1
                ReDim Preserve Campos(Cont)
            Else
                Campos(Cont) = Campos(Cont) & Char2
            End If
        Next
        Get_Campos_Coma = Campos
    End Function

    ''' <summary>
    ''' A comma split in which a double quote opens or closes a nesting level and is itself dropped,
    ''' so "a,b",c gives a,b and c.
    ''' </summary>
    Function Get_Campos_Coma_Cualificador(Txt As String) As String()
        Dim Campos(0) As String
        If Txt = "" Then
            ReDim Campos(1)
            Campos(1) = ""
            Get_Campos_Coma_Cualificador = Campos : Exit Function
        End If
        Dim Char2 As String
        Dim Cont As Int16 = 0 'NÚMERO DE ARRAY
        Dim Cont2 As Int16 = 0 'ANIDAMIENTO
        Dim J As Integer
        Dim EnComillas As Boolean = False
        For j = 0 To Len(Txt)
            If j = 0 Then
                Char2 = ","
            Else
                Char2 = Mid(Txt, j, 1)
            End If
            ' Quotes skip the backslash check, so a backslash does not escape them. Parentheses
            ' inside quotes still change the depth, so they must balance before a later comma can
            ' split again.
            If Char2 = "(" Or (Char2 = """" And Not EnComillas) Then
                Cont2 = Cont2 + 1
                If Char2 = """" Then
                    EnComillas = True
                    Continue For
                End If
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 - 1
                End If
            ElseIf Char2 = ")" Or (Char2 = """" And EnComillas) Then
                Cont2 = Cont2 - 1
                If Char2 = """" Then
                    EnComillas = False
                    Continue For
                End If
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then  'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 + 1
                End If
            ElseIf Char2 = "," Then
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'ESCAPAMOS LA , CUANDO ESTA ENMEDIO DE LA COLUMNA
                    Campos(Cont) = Campos(Cont) & Char2
                    Char2 = ""
                End If
            End If
            If Char2 = "," And Cont2 = 0 Then
                Cont = Cont + 1
                ReDim Preserve Campos(Cont)
            Else
                Campos(Cont) = Campos(Cont) & Char2
            End If
        Next
        Get_Campos_Coma_Cualificador = Campos

    End Function


    ''' <summary>
    ''' Plain split on every ";" with no nesting or escaping. Because i and Cont are Int16, text
    ''' longer than 32767 characters overflows the loop counter.
    ''' </summary>
    Function Get_Campos_PuntiComa(Txt As String) As String()
        Dim Campos(0) As String
        Dim Char2 As String
        Dim i As Int16
        Dim Cont As Int16 = 0
        For i = 0 To Len(Txt)
            If i = 0 Then
                Char2 = ";"
            Else
                Char2 = Mid(Txt, i, 1)
            End If
            If Char2 = ";" Then
                Cont = Cont + 1
                ReDim Preserve Campos(Cont)
            Else
                Campos(Cont) = Campos(Cont) & Char2
            End If
        Next
        Get_Campos_PuntiComa = Campos
    End Function
    ''' <summary>
    ''' Same as Get_Campos_Coma_Cualificador with ";" as the separator, including the dropped double
    ''' quotes and backslash escapes.
    ''' </summary>
    Function Get_Campos_PuntiComa_Cualificador(Txt As String) As String()
        Dim Campos(0) As String
        If Txt = "" Then
            ReDim Campos(1)
            Campos(1) = ""
            Get_Campos_PuntiComa_Cualificador = Campos : Exit Function
        End If
        Dim Char2 As String
        Dim Cont As Int16 = 0 'NÚMERO DE ARRAY
        Dim Cont2 As Int16 = 0 'ANIDAMIENTO
        Dim J As Integer
        Dim EnComillas As Boolean = False
        For j = 0 To Len(Txt)

            If j = 0 Then
                Char2 = ";"
            Else
                Char2 = Mid(Txt, j, 1)
            End If
            If Char2 = "(" Or (Char2 = """" And Not EnComillas) Then
                Cont2 = Cont2 + 1
                If Char2 = """" Then
                    EnComillas = True
                    Continue For
                End If

                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 - 1
                End If
            ElseIf Char2 = ")" Or (Char2 = """" And EnComillas) Then
                Cont2 = Cont2 - 1
                If Char2 = """" Then
                    EnComillas = False
                    Continue For
                End If
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then  'SI EL CARACTER ANTERIOR ES UN \ NO ANIDAMOS
                    Cont2 = Cont2 + 1
                End If
            ElseIf Char2 = ";" Then
                If j > 1 AndAlso Mid(Txt, j - 1, 1) = "\" Then   'ESCAPAMOS EL ; CUANDO ESTA ENMEDIO DE LA COLUMNA
                    Campos(Cont) = Campos(Cont) & Char2
                    Char2 = ""
                End If
            End If
            If Char2 = ";" And Cont2 = 0 Then
                Cont = Cont + 1
                ReDim Preserve Campos(Cont)
            Else
                Campos(Cont) = Campos(Cont) & Char2
            End If
        Next
        Get_Campos_PuntiComa_Cualificador = Campos
    End Function

    ''' <summary>
    ''' Plain split on every "." with no nesting or escaping, so "a.b.c" gives "a", "b" and "c" from
    ''' index 1. Empty text leaves index 1 as Nothing.
    ''' </summary>
    Function Get_Campos_Punto(Txt As String) As String()
        Dim Campos(0) As String
        Dim Char2 As String
        Dim i As Int16
        Dim Cont As Int16 = 0
        For i = 0 To Len(Txt)
            If i = 0 Then
                Char2 = "."
            Else
                Char2 = Mid(Txt, i, 1)
            End If
            If Char2 = "." Then
                Cont = Cont + 1
                ReDim Preserve Campos(Cont)
            Else
                Campos(Cont) = Campos(Cont) & Char2
            End If
        Next
        Get_Campos_Punto = Campos
    End Function

End Module
