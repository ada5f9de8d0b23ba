' Shared helpers for one module. The first rewrites a report's SQL condition, column list and
' table list: placeholder aliases are swapped for names that Get_Campos returns for a view code.
' Other helpers split text into words while respecting parentheses and backslash escapes, and load
' ten digit WAV files into the shared NumerosWav collection. The rest convert between "hh:mm:ss"
' text, seconds, milliseconds and decimal hours, and scale sizes to the screen. Apart from that
' collection, the helpers share only read-only globals such as Glo_Dns, WsofysPath and the screen
' dimensions.
Partial Module Comun_Publico

#Region "Visualizacion Reports AS400"



    ''' <summary>
    ''' Results come back only through the ByRef CondicionSel, CamposSel and TablasSel. View_Change
    ''' and the original strings are ByVal, so the caller's copies stay unchanged. Element 2 of
    ''' Get_Campos(View_Change) replaces the first placeholder family (L11, CFC, CFP) and element 4
    ''' replaces the second (L12, DFC, DFP).
    ''' </summary>
    Public Sub CamposSel_View_Change(ByVal Nombre_Listado As String,
                                    ByVal Condicion_Original As String, ByRef CondicionSel As String,
                                    ByVal Campos_Originales As String, ByRef CamposSel As String,
                                    ByVal Tablas_Originales As String, ByRef TablasSel As String,
                                    ByVal View_Change As String)
        View_Change = Replace(View_Change, "VI_INF_CLI_", "")
        View_Change = Replace(View_Change, "VI_INF_PRO_", "")
        CondicionSel = Condicion_Original
        ' Qualified references lose their alias before bare L11/L12 are replaced, so "L11.FECHA >
        ' 0" becomes "FECHA > 0" rather than getting the table name prefixed.
        CondicionSel = Replace(CondicionSel, "L11.", "")
        CondicionSel = Replace(CondicionSel, "L12.", "")
        CondicionSel = Replace(CondicionSel, "L11", Get_Campos(View_Change)(2))
        CondicionSel = Replace(CondicionSel, "L12", Get_Campos(View_Change)(4))
        ' A Set_Eor result of "E" selects the CLI prefix and RUT expansion; any other result
        ' selects the PRO prefix.
        If Set_Eor(Get_Campos(View_Change)(2)) = "E" Then
            CondicionSel = Replace(CondicionSel, "COP" & Get_Campos(View_Change)(2), "CLI" & Get_Campos(View_Change)(2))
            ' Replace matches text anywhere, so RUTCLI inside a longer identifier is also
            ' expanded.
            CondicionSel = Replace(CondicionSel, "RUTCLI", "CASE WHEN ISNULL(DIE.RUTDIE,'') <> '' THEN DIE.RUTDIE ELSE CLI.RUTCLI END")
        Else
            CondicionSel = Replace(CondicionSel, "COP" & Get_Campos(View_Change)(2), "PRO" & Get_Campos(View_Change)(2))
        End If

        Dim Num_Campos() As String
        Dim Campo As String
        Dim Lista_Campos As String


        Campos_Originales = UCase(Campos_Originales)
        Tablas_Originales = UCase(Tablas_Originales)

        Num_Campos = Get_Campos_Coma(Campos_Originales)


        Lista_Campos = ""
        ' Starts at index 1, so element 0 of the Get_Campos_Coma result is never read.
        For I As Integer = 1 To UBound(Num_Campos)
            Campo = UCase$(Num_Campos(I))
            ' A report name containing "C.RDL" selects the CFC/DFC placeholders; every other name
            ' uses CFP/DFP. The same test picks the table branch below.
            If InStr(Nombre_Listado, "C.RDL") > 0 Then
                Campo = Replace(Campo, "CFC", Get_Campos(View_Change)(2))
                Campo = Replace(Campo, "DFC", Get_Campos(View_Change)(4))
            Else
                Campo = Replace(Campo, "CFP", Get_Campos(View_Change)(2))
                Campo = Replace(Campo, "DFP", Get_Campos(View_Change)(4))
            End If


            ' A column without its own alias gets the original text as alias, so a renamed source
            ' keeps its old output name. For example, "IMPORTE" becomes "IMPORTE AS IMPORTE". A
            ' "*" is left unaliased.
            If InStr(Campo, " AS ") = 0 And Campo <> "*" Then
                Lista_Campos = Lista_Campos & Campo & " AS " & Num_Campos(I) & ","
            Else
                Lista_Campos = Lista_Campos & Campo & ","
            End If

        Next I
        ' Drops the trailing comma added after the last column.
        Lista_Campos = Mid(Lista_Campos, 1, Len(Lista_Campos) - 1)
        CamposSel = Lista_Campos

        If InStr(Nombre_Listado, "C.RDL") > 0 Then
            ' Variant prefixes are first normalised to CFC/DFC so that the two replacements at the
            ' end cover them all. Reordering these steps would leave the variants untouched.
            Tablas_Originales = Replace(Tablas_Originales, "CRC", "CFC")
            Tablas_Originales = Replace(Tablas_Originales, "CPC", "CFC")
            Tablas_Originales = Replace(Tablas_Originales, "CAC", "CFC")

            Tablas_Originales = Replace(Tablas_Originales, "DRC", "DFC")
            Tablas_Originales = Replace(Tablas_Originales, "DPC", "DFC")
            Tablas_Originales = Replace(Tablas_Originales, "DAC", "DFC")
            TablasSel = Tablas_Originales
            TablasSel = Replace(TablasSel, "CFC", Get_Campos(View_Change)(2))
            TablasSel = Replace(TablasSel, "DFC", Get_Campos(View_Change)(4))

        Else
            Tablas_Originales = Replace(Tablas_Originales, "CRP", "CFP")
            Tablas_Originales = Replace(Tablas_Originales, "CPP", "CFP")
            Tablas_Originales = Replace(Tablas_Originales, "CAP", "CFP")

            Tablas_Originales = Replace(Tablas_Originales, "DRP", "DFP")
            Tablas_Originales = Replace(Tablas_Originales, "DPP", "DFP")
            Tablas_Originales = Replace(Tablas_Originales, "DAP", "DFP")
            TablasSel = Tablas_Originales
            TablasSel = Replace(TablasSel, "CFP", Get_Campos(View_Change)(2))
            TablasSel = Replace(TablasSel, "DFP", Get_Campos(View_Change)(4))
            ' Applied only when the table list joins FPA.
            If InStr(TablasSel, "JOIN FPA") > 0 Then
                TablasSel = Replace(TablasSel, "CODAPA", "CODFPA")
            End If
        End If

    End Sub

#End Region
    ''' <summary>
    ''' Returns Glo_Dns up to the first backslash, e.g. "SRV\INST" gives "SRV". With no backslash it
    ''' returns the whole value.
    ''' </summary>
    Function Glo_Servidor() As String
        Dim I As Int16
        Dim Res As String = ""

        For I = 1 To Len(Glo_Dns)
            If Mid$(Glo_Dns, I, 1) = "\" Then
                Exit For
            End If
            Res = Res & Mid$(Glo_Dns, I, 1)
        Next I
        Return Res
    End Function
    ''' <summary>
    ''' Element 0 always stays empty and words start at index 1. Consecutive delimiters give empty
    ''' words. For example, "a,b" gives {"", "a", "b"}, and empty input gives two empty elements.
    ''' Delimiters inside parentheses stay within the word, and "\(" or "\)" does not change the
    ''' depth.
    ''' </summary>
    Public Function Get_Palabras(ByVal Txt As String) As String()
        Dim Palabras(0) As String
        Dim I As Integer

        If Txt = "" Then
            ReDim Palabras(1)
            Palabras(1) = ""
            Get_Palabras = Palabras
            Exit Function
        End If

        Dim Coma As String
        Dim Num_Palabras As Int16 = 0
        Dim Parentensis As Int16 = 0

        ' Index 0 acts as a virtual leading "|" so the first word is stored at index 1.
        For I = 0 To Len(Txt)
            If I = 0 Then
                Coma = "|"
            Else
                Coma = Mid$(Txt, I, 1)
            End If
            If Coma = "(" Then
                Parentensis = Parentensis + 1
                If I > 1 AndAlso Mid(Txt, I - 1, 1) = "\" Then
                    Parentensis = Parentensis - 1
                End If
            ElseIf Coma = ")" Then
                Parentensis = Parentensis - 1

                If I > 1 AndAlso Mid(Txt, I - 1, 1) = "\" Then
                    Parentensis = Parentensis + 1
                End If
            ElseIf Coma = "|" Then

                ' An escaped "|" is stored as a literal, and Coma is cleared so the check below
                ' does not split on it.
                If I > 1 AndAlso Mid(Txt, I - 1, 1) = "\" Then
                    Palabras(Num_Palabras) &= Coma
                    Coma = ""
                End If
            End If

            If (Coma = "|" Or InStr("[]!¿?*/()""\' ;,:-.+|%&@#^", Coma) > 0) And Parentensis = 0 Then
                Num_Palabras = Num_Palabras + 1
                ReDim Preserve Palabras(Num_Palabras)
            Else
                Palabras(Num_Palabras) &= Coma
            End If
        Next I
        Get_Palabras = Palabras

    End Function

    ''' <summary>
    ''' Keyed by digit "0".."9". It must hold a Collection before Carga_NumerosWav runs, because Add
    ''' is called on it directly.
    ''' </summary>
    Public NumerosWav As Collection

    ''' <summary>
    ''' Reads 0.WAV through 9.WAV from WsofysPath into byte arrays and adds each one under its digit
    ''' key.
    ''' </summary>
    Private Sub Carga_NumerosWav()
        Dim Fichero_FileStreamm As System.IO.FileInfo
        Dim Dm1 As System.IO.FileStream

        Dim Matriz() As Byte
        Dim Long_Fichero As Long
        Dim Num As Int16

        For Num = 0 To 9
            Fichero_FileStreamm = New System.IO.FileInfo(WsofysPath & "\" & Num & ".WAV")
            Dm1 = Fichero_FileStreamm.OpenRead
            Try

            Long_Fichero = Dm1.Length
            ' Clearing the array means an empty file stores Nothing rather than the previous
            ' digit's bytes.
            Erase Matriz

            If Long_Fichero > 0 Then
                ReDim Matriz(Long_Fichero - 1)
                Dm1.Read(Matriz, 0, Long_Fichero)
            End If
            Finally
                Dm1.Close()
            End Try

            NumerosWav.Add(Matriz, Num)
        Next
    End Sub
    ''' <summary>
    ''' Expects "hh:mm:ss.fff", e.g. "01:02:03.456" gives 3723456. Any other layout returns 0. With
    ''' no declared return type, the result is an Object holding a Double.
    ''' </summary>
    Function Hora_Milisegundos(ByVal Fecha As String)
        Dim Hora As Double = 0
        If Mid(Fecha, 3, 1) = ":" And Mid(Fecha, 6, 1) = ":" And IsNumeric(Mid(Fecha, 1, 2)) And IsNumeric(Mid(Fecha, 4, 2)) And IsNumeric(Mid(Fecha, 7, 2)) And IsNumeric(Mid(Fecha, 10, 3)) Then
            Hora = CDbl(Mid(Fecha, 1, 2)) * 3600000 + CDbl(Mid(Fecha, 4, 2)) * 60000 + CDbl(Mid(Fecha, 7, 2)) * 1000 + CDbl(Mid(Fecha, 10, 3))

        End If
        Return Hora

    End Function
    ''' <summary>
    ''' "01:02:03" gives 3723. Text that fails the layout checks gives 0.
    ''' </summary>
    Function Hora_Segundos(ByVal Fecha As String) As Integer
        Dim Hora As Integer = 0
        If Mid(Fecha, 3, 1) = ":" And Mid(Fecha, 6, 1) = ":" And IsNumeric(Mid(Fecha, 1, 2)) And IsNumeric(Mid(Fecha, 4, 2)) And IsNumeric(Mid(Fecha, 7, 2)) Then
            Hora = CDbl(Mid(Fecha, 1, 2)) * 3600 + CDbl(Mid(Fecha, 4, 2)) * 60 + CDbl(Mid(Fecha, 7, 2))
        End If
        Return Hora
    End Function
    ''' <summary>
    ''' 3723 gives 1 hour, leaving 123 seconds, then 2 minutes and 3 seconds: "01:02:03". Int floors
    ''' each division.
    ''' </summary>
    Function Segundos_Hora(ByVal Segundos As Integer) As String
        Dim Horas As Integer = Int(Segundos / 3600)
        Dim Prim_Parte As String = Format(Horas, "00") & ":"
        Segundos = Segundos - (Horas * 3600)
        Horas = Int(Segundos / 60)
        Dim Segda_Parte As String = Prim_Parte & Format(Horas, "00") & ":"
        Segundos = Segundos - (Horas * 60)
        Return Segda_Parte & Format(Segundos, "00")
    End Function

    ''' <summary>
    ''' 90 minutes gives 1 hour plus 30/60, so the result is 1.5.
    ''' </summary>
    Function Minutos_a_HorasMinutosDecimal(ByVal Minutos As Integer) As Double
        Dim Horas As Integer = Int(Minutos / 60)
        Dim MinutosConvertidosHoraDecimal As Double = Minutos - (Horas * 60)
        MinutosConvertidosHoraDecimal = MinutosConvertidosHoraDecimal / 60
        MinutosConvertidosHoraDecimal = Horas + MinutosConvertidosHoraDecimal
        Return MinutosConvertidosHoraDecimal
    End Function

    ''' <summary>
    ''' Returns True only for the argument "W".
    ''' </summary>
    Public Function Version11(Optional ByVal Pantalla11 As String = "") As Boolean
        If Pantalla11 = "W" Then
            Version11 = True
        Else
            Version11 = False
        End If
    End Function


    ''' <summary>
    ''' "FTA" divides by ResolucionX. Otherwise the size is multiplied by 1024/Ancho_Pantalla for
    ''' "X", and by 768/Alto_Pantalla for anything else. For example, 100 on a 2048-wide screen
    ''' gives 50. Assigning back to Integer rounds the result.
    ''' </summary>
    Public Function Resolu_Real(ByVal Tama As Integer, ByVal AnchoPanta As Integer, ByVal XoY As String) As Single
        Dim PantResPri As Integer = 1024
        Dim PantAltPri As Integer = 768
        Dim factor As Double

        If XoY = "FTA" Then
            Tama = Tama / ResolucionX
        Else
            factor = PantResPri / Ancho_Pantalla
            Dim factor_y = PantAltPri / Alto_Pantalla
            If XoY = "X" Then
                Tama = CInt(Tama * factor)
            Else
                Tama = CInt(Tama * factor_y)
            End If
        End If
        Resolu_Real = Tama
    End Function

End Module
