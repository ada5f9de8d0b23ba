' Checks and converts field values for storage and screens: it rounds numbers to fixed decimals,
' rewrites comma-decimal text and quotes for SQL text, rounds and adjusts prices, and validates
' text boxes. Valor_Ok is the validation entry point. It translates a box's Miv/Mav bounds, tests
' them with Txt_Miv_Mav, then tests the Opt list with Txt_Lista. Both results feed one ByRef
' message string. F_Redon relies on Valor_000000 to clean up the scaled price before rounding.
Partial Module Comun_Publico


    ''' <summary>
    ''' DBNull and blank input give 0. Strings go through Valor first; anything else is formatted
    ''' directly. The result is rounded by formatting to four decimals and converting back, so
    ''' 3.14159 becomes 3.1416.
    ''' </summary>
    Function Valor_0000(Numero As Object) As Double
        If Numero Is DBNull.Value Then
            Valor_0000 = 0
        ElseIf Trim(Numero) = "" Then
            Valor_0000 = 0
        Else
            If Numero.GetType.ToString = "System.String" Then
                Valor_0000 = Format(Valor(Numero), "########0.0000")
            Else
                Valor_0000 = Format(Numero, "########0.0000")
            End If
        End If
    End Function
    ''' <summary>
    ''' Same as Valor_0000 but keeps five decimals.
    ''' </summary>
    Function Valor_00000(Numero As Object) As Double
        If Numero Is DBNull.Value Then
            Valor_00000 = 0
        ElseIf Trim(Numero) = "" Then
            Valor_00000 = 0
        Else
            If Numero.GetType.ToString = "System.String" Then
                Valor_00000 = Format(Valor(Numero), "########0.00000")
            Else
                Valor_00000 = Format(Numero, "########0.00000")
            End If
        End If
    End Function
    ''' <summary>
    ''' Same as Valor_0000 but keeps six decimals, so it can tidy a value such as 12.34 * 100 before
    ''' F_Redon divides it.
    ''' </summary>
    Function Valor_000000(Numero As Object) As Double
        If Numero Is DBNull.Value Then
            Valor_000000 = 0
        ElseIf Trim(Numero) = "" Then
            Valor_000000 = 0
        Else
            If Numero.GetType.ToString = "System.String" Then
                Valor_000000 = Format(Valor(Numero), "########0.000000")
            Else
                Valor_000000 = Format(Numero, "########0.000000")
            End If
        End If
    End Function
    ''' <summary>
    ''' Turns comma-decimal text into dot-decimal text by dropping dots, then turning commas into
    ''' dots, so "1.234,56" becomes "1234.56". DBNull and blank give "0".
    ''' </summary>
    Function Valor_Str(Tira As Object) As String
        If Tira Is DBNull.Value Then
            Valor_Str = CStr(0)
        ElseIf Trim(Tira) = "" Then
            Valor_Str = CStr(0)
        Else
            Valor_Str = Replace(Replace(Tira, ".", ""), ",", ".")
        End If
    End Function
    Function Valor_Update(Tira As Object) As String
        Return Valor_Str(Tira)
    End Function
    ''' <summary>
    ''' Under SqlServer, single quotes first become double quotes and then every double quote
    ''' becomes "#d#", so O'Neil becomes O#d#Neil. Otherwise double quotes become single quotes.
    ''' </summary>
    Function Texto_Update(Texto As String) As String
        If SqlServer Then
            Texto_Update = Replace(Replace(Texto, "'", """"), """", "#d#")
        Else
            Texto_Update = Replace(Texto, """", "'")
        End If
    End Function
    Function Impar(Numero As Double) As Boolean
        ' Any value that is not an exact multiple of 2 counts as odd, including fractions: 3 and
        ' 2.5 both give True.
        If Numero = Int(Numero / 2) * 2 Then Impar = False Else Impar = True
    End Function
    ''' <summary>
    ''' Rounds Precio to a step of Redondeo. A step of 0 returns the price unchanged. Steps above 10
    ''' and below 101 replace the last two digits. Other steps round to the nearest multiple, and
    ''' Alza pushes prices that are not already a multiple upward.
    ''' </summary>
    Function F_Redon(Precio As Double, Optional Redondeo As Double = 0.01, Optional Alza As Boolean = False) As Double
        Dim p, v, n As Double
        Dim anti, siguiente As Double
        Dim M As Double
        n = Precio
        M = 0
        If Redondeo = 0 Then
            F_Redon = Precio
        ElseIf Redondeo > 10 And Redondeo < 101 Then
            ''''-----Si el redondeo es > 10 indica que se está redondeando el 
            ''''-----último número del precio a redondeo(10-->0,20-->0) es, por ejemplo el campo Art.Precio1
            p = Int(Precio / 100)
            ' For example, Precio 1234 with Redondeo 99 gives 12 * 100 + 99 = 1299.
            F_Redon = p * 100 + Redondeo
        Else
            ' Steps under 1 are scaled by 100 so the arithmetic runs on whole units. For example,
            ' 12.34 with step 0.05 becomes 1234 with step 5.
            If Redondeo < 1 Then
                M = 100
                Precio = Valor_000000(Precio * M)
                Redondeo = Redondeo * M
            End If
            ' p is the multiple at or below the price and v is the next one up. For 1234 with step
            ' 5, p = 1230, v = 1235, anti = 1 and siguiente = 4, so the result is 1235, or 12.35
            ' after unscaling.
            p = Int(Precio / Redondeo)
            v = Int(Precio / Redondeo)
            v = (v + 1) * Redondeo
            p = p * Redondeo
            anti = Math.Abs(v - Precio)
            siguiente = Math.Abs(p - Precio)
            ' With Alza, 1231 with step 5 goes up to 1235 instead of down to 1230. A price already
            ' on a multiple has siguiente = 0 and stays where it is.
            If anti < siguiente Or (Alza And siguiente <> 0) Then
                If siguiente <= Redondeo And (siguiente <> 0 Or (Alza)) Then
                    n = v
                Else
                    If Redondeo = 0.01 Then
                        n = Valor_00(Precio)
                    Else
                        n = p
                    End If
                End If
            ElseIf anti > siguiente Then
                n = p
            ElseIf anti = siguiente Then
                ' On an exact midpoint v is always larger, so halves round up.
                If v < p Then
                    n = p
                Else
                    n = v
                End If
            End If
            ' M is only nonzero when the step was scaled, which undoes the factor of 100.
            If M <> 0 Then n = n / M
            F_Redon = n
        End If
    End Function
    Function F_Variar(Precio As Double, Porcen As Double) As Double
        ' Applies a percentage change: 100 with 21 gives 121, and 100 with -10 gives 90.
        F_Variar = Precio * (1 + (Porcen / 100))
    End Function
    ''' <summary>
    ''' Returns False when the box fails its range or list check. Men collects the range message
    ''' first, then the list message.
    ''' </summary>
    Function Valor_Ok(Sender As MiTextbox, ByRef Men As String, IdPantalla As Short) As Boolean
        Dim Val_Posibles(0) As String, ValTxt_Posibles(0) As String, Opts As Short
        Dim Miv, Mav As String
        Dim i As Short
        ' A box with no bounds and no option list is always valid.
        If Sender.Miv = "" And Sender.Mav = "" And Sender.Opt = "" Then
            Valor_Ok = True
            Exit Function
        End If
        Miv = Traduce_Parametros(Sender.Miv)
        Mav = Traduce_Parametros(Sender.Mav)
        Valor_Ok = True
        Men = ""
        If Not Txt_Miv_Mav(Sender, Miv, Mav) Then
            Valor_Ok = False
            ' With Opt "NOAVISA" the range failure still returns False but leaves no message.
            ' Txt_Lista then returns True for it, because it has neither "\" nor "@".
            If Sender.Opt <> "NOAVISA" Then
                Dim F As String
                F = Sender.Nombre
                If IdPantalla <> -1 Then
                    If Forms(IdPantalla).Panta.Existe_Label(Sender.Nombre) Then F = Forms(IdPantalla).Panta.LabelText(Sender.Nombre)
                End If
                Men = Men & F & " valores entre """ & Miv & """ y """ & Mav & """"
                ' The label and text are only animated while the screen is saving data, and not on
                ' screens whose name starts with "M-TPV".
                If IdPantalla <> -1 AndAlso Forms(IdPantalla).Panta.Grabando_Datos AndAlso Mid(Forms(IdPantalla).Nombre, 1, 5) <> "M-TPV" Then
                    If Forms(IdPantalla).Panta.Existe_Label(Sender.Nombre) Then Forms(IdPantalla).Panta.Animacion_Label(Sender.Nombre)
                    Forms(IdPantalla).Panta.Animacion_Texto(Sender.Nombre)
                End If
            Else
                Men = ""
            End If
        End If
        If Not Txt_Lista(Sender, Val_Posibles, ValTxt_Posibles, Opts) Then
            Valor_Ok = False
            Men = Men & Sender.Nombre & " valores posibles: "
            If Opts <> -1 Then
                For i = 0 To UBound(Val_Posibles)
                    Men = Men & Val_Posibles(i) & "-" & ValTxt_Posibles(i)
                    If i <> UBound(Val_Posibles) Then Men = Men & ", "
                Next
            End If
            Depura("AVISO: El campo " & Sender.Nombre & " no está dentro de los valores " & Men, False)
        End If
    End Function

    ''' <summary>
    ''' Parses Opt as entries separated by "@", each written "value\text". For "1\Sí@2\No" it builds
    ''' values 1 and 2 with texts Sí and No. It returns True when there is no list or when .Text
    ''' matches a value.
    ''' </summary>
    Function Txt_Lista(Sender As MiTextbox, ByRef Val_Posibles() As String, ByRef ValTxt_Posibles() As String, ByRef Opts As Short) As Boolean
        With Sender
            Dim Val_Tmp As String, ValTxt_Tmp As String, i As Short
            Dim Busca_Lista As String
            Txt_Lista = True
            Val_Tmp = ""
            ValTxt_Tmp = ""
            i = 1
            Opts = -1
            Busca_Lista = .Opt
            If Not Nada(Busca_Lista, False) Then
                ' A nonempty Opt without "\" or "@" is not treated as a list.
                If InStr(Busca_Lista, "\") = 0 And InStr(Busca_Lista, "@") = 0 Then Exit Function
                Dim Car, Vlr As String, Asigna, BuscaDesde As Boolean
                Vlr = .Text
                Asigna = True
                BuscaDesde = False
                While i <= Len(Busca_Lista)
                    Car = Mid(Busca_Lista, i, 1)
                    ' After "\", characters go to the description only; the separator itself is
                    ' skipped by reading the next character.
                    If Car = "\" Then
                        Asigna = False
                        BuscaDesde = True
                        i = i + 1
                        Car = Mid(Busca_Lista, i, 1)
                    End If
                    ' Each "@" stores the pending pair and restarts value collection with the
                    ' character after it, so "@" is never stored.
                    If Car = "@" Then
                        If Len(Val_Tmp) > 0 Then
                            Opts = Opts + 1
                            ReDim Preserve Val_Posibles(Opts)
                            ReDim Preserve ValTxt_Posibles(Opts)
                            Val_Posibles(Opts) = Val_Tmp
                            ValTxt_Posibles(Opts) = ValTxt_Tmp
                            Val_Tmp = ""
                            ValTxt_Tmp = ""
                        End If
                        Asigna = True
                        BuscaDesde = False
                        i = i + 1
                        Car = Mid(Busca_Lista, i, 1)
                    End If
                    If Asigna Then Val_Tmp = Val_Tmp & Car
                    If BuscaDesde Then ValTxt_Tmp = ValTxt_Tmp & Car
                    i = i + 1
                End While
                ' The last entry has no trailing "@", so it is stored here.
                If Not Nada(Val_Tmp, False) Then
                    Opts = Opts + 1
                    ReDim Preserve Val_Posibles(Opts)
                    ReDim Preserve ValTxt_Posibles(Opts)
                    Val_Posibles(Opts) = Val_Tmp
                    ValTxt_Posibles(Opts) = ValTxt_Tmp
                    Val_Tmp = ""
                    ValTxt_Tmp = ""
                End If
                If Opts <> -1 Then
                    Txt_Lista = False
                    Dim T As String
                    T = .Tip
                    For i = 0 To UBound(Val_Posibles)
                        ' Numeric boxes compare with Val, so text "02" matches option "2".
                        If T = "N" Then
                            If Val(Vlr) <> Val(Val_Posibles(i)) Then Continue For
                            Txt_Lista = True
                            Exit For
                        End If
                        If Cadena(Vlr) = Cadena(Val_Posibles(i)) Then
                            Txt_Lista = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Checks .Text against inclusive bounds; an empty bound is not checked. Date boxes must hold a
    ''' valid date. Miv and Mav are passed by value, so any conversion here does not change the text
    ''' Valor_Ok shows.
    ''' </summary>
    Function Txt_Miv_Mav(Sender As MiTextbox, Miv As String, Mav As String) As Boolean
        With Sender
            If .Tip = "F" Then
                If Not IsDate(.Text) Then
                    Txt_Miv_Mav = False
                    Exit Function
                Else
                    If Not Nada(Miv, False) Then
                        If Not IsDate(Miv) Then 'hay que comparar el Miv con la princ.
                            ' A bound that is still not a date after mk_fec is ignored.
                            Miv = mk_fec(Miv)
                        End If
                        If IsDate(Miv) Then
                            ' yyyymmdd strings sort in date order, so comparing them as text
                            ' compares the dates.
                            If formato(.Text, "yyyymmdd", 0) < formato(Miv, "yyyymmdd", 0) Then
                                Txt_Miv_Mav = False
                                Exit Function
                            End If
                        End If
                    End If
                    If Nada(Mav, False) = False Then
                        If Not IsDate(Mav) Then
                            Mav = mk_fec(Mav)
                        End If
                        If IsDate(Mav) Then
                            If formato(.Text, "yyyymmdd", 0) > formato(Mav, "yyyymmdd", 0) Then
                                Txt_Miv_Mav = False
                                Exit Function
                            End If
                        End If
                    End If
                    Txt_Miv_Mav = True
                End If
            Else
                Txt_Miv_Mav = True
                If Nada(Miv, False) = False Then
                    If .Tip = "N" Then
                        If Valor(.Text) < Valor(Miv) Then Txt_Miv_Mav = False
                    Else
                        ' Non-numeric boxes compare as text, so "9" counts as greater than a bound
                        ' of "10".
                        If .Text < Miv Then Txt_Miv_Mav = False
                    End If
                End If
                If Nada(Mav, False) = False Then
                    If .Tip = "N" Then
                        If Valor(.Text) > Valor(Mav) Then Txt_Miv_Mav = False
                    Else
                        If .Text > Mav Then Txt_Miv_Mav = False
                    End If
                End If
            End If
        End With
    End Function

End Module
