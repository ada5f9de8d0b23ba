' Splits delimited text into field arrays and tidies SQL condition fragments. It also builds a
' WHERE clause for an opening-to-closing date and time window. Every splitter starts its loop at
' index 0 and treats that position as a delimiter, so element 0 is left untouched and the first
' real field lands at index 1. The splitters differ in their separator and in how they treat
' parentheses and escapes. Construct_Ape_Cie relies on Nada for the caller's condition and on
' Valor_Str and formato for the values it embeds.
Partial Module Comun_Publico

    Public Function Get_Campos_Tab(Txt As String) As String()

        Dim CamposC(0) As String
        Dim Caracter As String
        Dim o As Int16 = 0
        ' Example: "a" & vbTab & "b" gives {Nothing, "a", "b"}. Consecutive tabs give empty
        ' fields.
        For i As Int16 = 0 To Len(Txt)
            If i = 0 Then Caracter = vbTab Else Caracter = Mid(Txt, i, 1)
            If Caracter = vbTab Then
                o = o + 1
                ReDim Preserve CamposC(o)
            Else
                CamposC(o) += Caracter
            End If
        Next
        Get_Campos_Tab = CamposC
    End Function

    Public Function Get_Campos_SoloPipe(Txt As String) As String()

        Dim CamposC(0) As String
        ' Empty input gives a one-element array whose only entry is Nothing, so it has no index-1
        ' field.
        If Txt = "" Then
            ReDim CamposC(0)
            Return CamposC
        End If

        Dim Caracter As String
        Dim o As Int16 = 0
        Dim p As Int16 = 0

        For i As Int16 = 0 To Len(Txt)
            If i = 0 Then Caracter = "|" Else Caracter = Mid(Txt, i, 1)

            ' p counts open parentheses, so pipes inside brackets stay in the field. Example:
            ' "a|(b|c)" gives {Nothing, "a", "(b|c)"}.
            If Caracter = "(" Then p = p + 1
            If Caracter = ")" Then p = p - 1

            If Caracter = "|" And p = 0 Then
                o = o + 1
                ReDim Preserve CamposC(o)
            Else
                CamposC(o) += Caracter
            End If
        Next

        Get_Campos_SoloPipe = CamposC

    End Function

    Public Function Get_Campos_Igual(Txt As String) As String()
        Dim CamposC(0) As String
        ' Empty input gives two elements so callers can read index 1 as "" without a bounds check.
        If Txt = "" Then

            ReDim CamposC(1)
            CamposC(1) = ""
            Return CamposC

        End If

        Dim StrChar As String
        Dim CInstr As Int16 = 0
        Dim CIgual As Int16 = 0

        For i = 0 To Len(Txt)

            If i = 0 Then StrChar = "=" Else StrChar = Mid(Txt, i, 1)

            If StrChar = "(" Then
                CIgual = CIgual + 1
                If i > 1 Then
                    ' A backslash before a bracket undoes the depth change, so escaped brackets do
                    ' not protect an "=" from splitting.
                    If Mid(Txt, i - 1, 1) = "\" Then CIgual = CIgual - 1
                End If
            ElseIf StrChar = ")" Then
                CIgual = CIgual - 1
                If i > 1 Then
                    If Mid(Txt, i - 1, 1) = "\" Then CIgual = CIgual + 1
                End If
            ElseIf StrChar = "=" Then
                If i > 1 Then
                    ' For "\=", the "=" is appended and StrChar is blanked so the split test below
                    ' fails. The backslash was appended on the previous pass and stays. Example:
                    ' "a\=b=c" gives {Nothing, "a\=b", "c"}.
                    If Mid(Txt, i - 1, 1) = "\" Then
                        CamposC(CInstr) += StrChar
                        StrChar = ""
                    End If
                End If
            End If

            If StrChar = "=" And CIgual = 0 Then
                CInstr = CInstr + 1
                ReDim Preserve CamposC(CInstr)
            Else
                CamposC(CInstr) += StrChar
            End If
        Next

        Get_Campos_Igual = CamposC

    End Function

    Public Function Get_Campos_WebService(Txt As String) As String()

        Dim NuevoArray(0) As String
        If Txt = "" Then
            ReDim NuevoArray(0)
            Return NuevoArray
        End If

        Dim Caracter As String
        Dim o As Int16 = 0
        Dim p As Int16 = 0

        For i As Int16 = 0 To Len(Txt)
            ' The separator is the three-character token "#p#". A lone "#" is kept as ordinary
            ' text.
            If i = 0 Then Caracter = "#p#" Else Caracter = Mid(Txt, i, 1)

            If Caracter = "#" Then
                If Mid(Txt, i, 3) = "#p#" Then
                    Caracter = "#p#"
                    ' Skips the remaining two characters of the token. The loop bound was fixed
                    ' when the loop started. Example: "x#p#y" gives {Nothing, "x", "y"}.
                    i = i + 2
                End If
            End If

            ' p is never changed, so the split happens at every token.
            If Caracter = "#p#" And p = 0 Then
                o = o + 1
                ReDim Preserve NuevoArray(o)
            Else
                NuevoArray(o) += Caracter
            End If
        Next


        Get_Campos_WebService = NuevoArray
    End Function

    Public Function Nada(Texto As Object, Optional Cero As Boolean = False) As Boolean

        ' Returns True for DBNull and for blank text. When Cero is set, it also returns True for
        ' zero values and for strings containing "D" or "E". In every other case the result stays
        ' at its default of False.
        If Texto Is System.DBNull.Value Then
            Nada = True
        ElseIf RTrim(LTrim(Texto)) = "" Then
            Nada = True
        ElseIf Cero Then
            If Texto.GetType.ToString = "System.String" AndAlso (InStr(Texto, "D") > 0 Or InStr(Texto, "E") > 0) Then
                Nada = True
            Else
                Try
                    If Valor(Texto) = 0 Then
                        Nada = True
                        Exit Function
                    End If
                Catch ex As Exception
                    ' A conversion failure shows a message only when no task is running. Either
                    ' way the function returns False.
                    If Not Ejecutando_Tarea Then MsgBox("Function Nada->" & ex.ToString)
                    Exit Function
                End Try
            End If
        Else
            Nada = False
        End If

    End Function

    Public Function Cadena(Texto As Object) As String

        Cadena = ""
        If Not Texto Is System.DBNull.Value Then
            ' DBNull becomes ""; any other value is trimmed on both sides.
            Cadena = Trim(Texto)
        End If

    End Function

    Public Function RCadena(Texto As Object) As String

        RCadena = ""
        If Not Texto Is System.DBNull.Value Then
            RCadena = RTrim(Texto)
        End If

    End Function

    Public Function Quita_and(Condicion As String) As String


        ' The check ignores case. The text after "AND" keeps its own leading space, so " AND x"
        ' becomes " x".
        If UCase(Mid$(Condicion, 1, 4)) = " AND" Then
            Quita_and = Mid$(Condicion, 5, Len(Condicion))
        ElseIf UCase(Mid$(Condicion, 1, 3)) = "AND" Then
            Quita_and = Mid$(Condicion, 4, Len(Condicion))
        Else
            Quita_and = Condicion
        End If

    End Function

    Public Function Quita_and_final(Condicion As String) As String


        ' Trailing spaces are removed before the check, so "a=1 AND  " becomes "a=1". Text of four
        ' characters or fewer, and text with no trailing AND, is returned untrimmed.
        Dim CondToAdd As String = RTrim(Condicion)

        If Len(CondToAdd) > 4 Then
            If UCase(Mid$(CondToAdd, Len(CondToAdd) - 3, 4)) = " AND" Then
                Quita_and_final = Mid$(CondToAdd, 1, Len(CondToAdd) - 4)
            Else
                Quita_and_final = Condicion
            End If
        Else
            Quita_and_final = Condicion
        End If

    End Function

    Public Function Quita_or(Condicion As String) As String

        If UCase(Mid$(Condicion, 1, 3)) = " OR" Then
            Quita_or = Mid$(Condicion, 4, Len(Condicion))
        ElseIf UCase(Mid$(Condicion, 1, 2)) = "OR" Then
            Quita_or = Mid$(Condicion, 3, Len(Condicion))
        Else
            Quita_or = Condicion
        End If

    End Function

    Public Function Quita_Parentesis(Texto As String) As String

        If Len(Texto) <= 0 Then GoTo Salida

        Texto = Cadena(Texto)
        If Len(Texto) <= 0 Then GoTo Salida

        ' Removes only one outer pair, and only when the trimmed text both starts with "(" and
        ' ends with ")". It does not check that the two brackets match each other.
        If Mid$(Texto, 1, 1) = "(" And Mid$(Texto, Len(Texto), 1) = ")" Then
            Texto = Mid$(Texto, 2, Len(Texto))
            Texto = Mid$(Texto, 1, Len(Texto) - 1)
        End If

Salida:
        Quita_Parentesis = Texto

    End Function

    Public Function Condicion_Pipes(Parametro As String) As String

        Dim NuevaCondicion As String = ""

        ' Interleaves pipes between characters, so "abc" becomes "a|b|c". Empty input returns "".
        For i As Int16 = 1 To Len(Parametro)
            NuevaCondicion = NuevaCondicion & Mid$(Parametro, i, 1) & "|"
        Next

        If Len(NuevaCondicion) > 1 Then NuevaCondicion = Mid$(NuevaCondicion, 1, Len(NuevaCondicion) - 1)

        Condicion_Pipes = NuevaCondicion

    End Function

    Public Function Construct_Ape_Cie(Condicion As String, Fichero As String, Caja As String, Fec_Ape As String, Hor_Ape As String, Fec_Cie As String, Hor_cie As String) As String

        If Not IsDate(Fec_Ape) Or Not IsDate(Fec_Cie) Then

            ' Unparseable dates give a clause that matches no rows.
            Construct_Ape_Cie = " WHERE 1=0"

        Else

            Dim Dias As Integer = DateDiff(DateInterval.Day, CDate(Fec_Ape), CDate(Fec_Cie))

            Dim CondiTemp As String
            Dim Cuantos As String
            ' For a multi-day window, the opening day filters from Hor_Ape, the closing day
            ' filters up to Hor_cie, and each day in between is included whole. Example: opening
            ' 01/03 and closing 03/03 give Dias=2, and the loop adds 02/03 once.
            If Dias > 0 Then

                Cuantos = "(FECXXX = '" & Fec_Ape & "' AND HORXXX >= " & Valor_Str(Hor_Ape) & ") OR " &
                          "(FECXXX = '" & Fec_Cie & "' AND HORXXX <= " & Valor_Str(Hor_cie) & ")"

                For i As Integer = 1 To Dias - 1
                    Cuantos = Cuantos & " OR (FECXXX = '" & formato(CDate(Fec_Ape).AddDays(i), "dd/mm/yyyy", 0) & "')"
                Next

            Else
                Cuantos = "(FECXXX = '" & Fec_Ape & "' AND HORXXX >= " & Valor_Str(Hor_Ape) & " AND HORXXX <= " & Valor_Str(Hor_cie) & ")"
            End If

            CondiTemp = " CAJXXX = " & Caja & " AND (" & Cuantos & ")"
            If Not Nada(Condicion, False) Then Condicion = Condicion & " AND "

            ' XXX is replaced by Fichero only in the generated part, turning FECXXX into FEC
            ' followed by Fichero. Caja and the caller's Condicion are inserted as given.
            Construct_Ape_Cie = " WHERE " & Condicion & Replace(CondiTemp, "XXX", Fichero)

        End If


    End Function

End Module
