' Reads, writes and creates configuration parameters kept in the PAR table, and filters keystrokes
' for numeric entry fields. Par reads from Par_Tab, an in-memory table in which each parameter
' code is a column name and its value is that column's Caption. Codes that are not loaded fall
' back to hard-coded defaults. Graba_Par updates PAR through Datos.Sql and then reloads Par_Tab
' with Get_Par(True), so later Par calls see the new value. Nuevo_Par inserts a row but does not
' reload, so Par cannot return the new code until Get_Par runs again.
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Management
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Web

Partial Module Comun_Publico

    ''' <summary>
    ''' Accepts digits, comma, minus and backspace (Asc 8), and also the search operators &gt; &lt;
    ''' : | when Buscando is True; for example "&lt;" gives False while typing and True while
    ''' searching. Since And and Or evaluate every operand, Asc(Tecla) always runs, so an empty
    ''' Tecla throws instead of returning.
    ''' </summary>
    Function key_numero(ByVal Tecla As String, ByVal Buscando As Boolean) As Boolean
        If (Tecla >= "0" And Tecla <= "9" Or Tecla = "," Or Tecla = "-" Or Asc(Tecla) = 8 Or ((Tecla = ">" Or Tecla = "<" Or Tecla = ":" Or Tecla = "|") And Buscando)) = False Then key_numero = False Else key_numero = True
    End Function
    ''' <summary>
    ''' Always returns a String; an unloaded Par_Tab gives "" without any warning.
    ''' </summary>
    Function Par(ByVal Parametro As String) As String
        If Par_Tab Is Nothing Then
            Par = ""
            Exit Function
        End If
        ' A code with no column in Par_Tab takes a built-in default, so callers get a usable value
        ' before the parameter exists in the database. Numeric defaults such as 30 for AVIRECECO
        ' are converted implicitly and returned as "30".
        If Par_Tab.Columns.IndexOf(Parametro) = -1 Then
            If Parametro = "IDIOMA" Then Par = "" : Exit Function
            If Parametro = "DEFAGEWEB" Then Par = "1" : Exit Function
            If Parametro = "ORDENDTOS" Then Par = "1" : Exit Function
            If Parametro = "TECTAC" Then Par = "N" : Exit Function
            If Parametro = "AVIRECECO" Then Par = 30 : Exit Function
            If Parametro = "AVIRECEXI" Then Par = 15 : Exit Function
            If Parametro = "AVIRECSYS" Then Par = 30 : Exit Function
            If Parametro = "AVICOMPRO" Then Par = 30 : Exit Function
            If Parametro = "AVIEXINEG" Then Par = 10 : Exit Function
            If Parametro = "BRALETRO-AME" Then Par = 0 : Exit Function
            If Parametro = "BRALETRO-TIE" Then Par = 0 : Exit Function
            If Parametro = "ULTAPE" Then Par = "0" : Exit Function
            If Parametro = "EMPSUBASDE" Then Par = 0 : Exit Function
            If Parametro = "TICDETA" Then Par = "S" : Exit Function
            If Parametro = "COP1" Then Par = "0" : Exit Function
            If Parametro = "PORTA" Then Par = "N" : Exit Function
            ' Any code starting with SEM, for example SEM1 or SEMANA, matches here and yields "".
            If Mid(Parametro, 1, 3) = "SEM" Then Par = "" : Exit Function
            If Parametro = "NUEVAEMP" Then Par = "" : Exit Function
            If Parametro = "ORDENENL" Then Par = "" : Exit Function
            If Parametro = "RESTAMPAN" Then Par = "" : Exit Function
            If Parametro = "RESTAMTXT" Then Par = "" : Exit Function
            If Parametro = "RESTAMLBL" Then Par = "" : Exit Function
            If Parametro = "RESTAMCUA" Then Par = "" : Exit Function
            If Parametro = "RESTAMPES" Then Par = "7,9" : Exit Function
            If Parametro = "RESTAMLIS" Then Par = "8" : Exit Function
            If Parametro = "RESTAMBOT" Then Par = "" : Exit Function
            If Parametro = "RESTAMLIP" Then Par = "" : Exit Function
            ' These two return whatever CorrFuenteX and CorrFuenteY hold at the moment of the
            ' call, not a fixed constant.
            If Parametro = "RESCORRX" Then Par = CorrFuenteX : Exit Function
            If Parametro = "RESCORRY" Then Par = CorrFuenteY : Exit Function
            If Parametro = "TPVTACDOC" Then Par = "TIC" : Exit Function
            If Parametro = "TTACLA" Then Par = "N" : Exit Function
            If Parametro = "BLQAUT" Then Par = "0" : Exit Function
            If Parametro = "IVAINCDCO" Then Par = "B" : Exit Function
            If Parametro = "CUE44" Then Par = "S" : Exit Function
            If Parametro = "EMAOUT" Then Par = "N" : Exit Function
            If Parametro = "ENVAPRO" Then Par = "S" : Exit Function
            If Parametro = "ENVACLI" Then Par = "S" : Exit Function
            If Parametro = "POSICBOT" Then Par = "D" : Exit Function
            If Parametro = "FECENVA" Then Par = "01/01/1900" : Exit Function
            If Parametro = "AVISOMOV" Then Par = "S" : Exit Function
            If Parametro = "TTACLIAGE" Then Par = "1" : Exit Function
            If Parametro = "DIVFIN" Then Par = "N" : Exit Function
            If Parametro = "LOTBLANAUT" Then Par = "N" : Exit Function
            If Parametro = "PESOCAJ" Then Par = "C" : Exit Function
            If Parametro = "SIISN" Then Par = "N" : Exit Function
            If Parametro = "EAN128ETXF" Then Par = "" : Exit Function
            If Parametro = "ACTFEECPC" Then Par = "S" : Exit Function
            If Parametro = "ACTUPCDAC" Then Par = "N" : Exit Function
            If Parametro = "SERCACENL" Then Par = "ALB" : Exit Function
            If Parametro = "REGLOTAUTO" Then Par = "N" : Exit Function
            If Parametro = "TPVTACPVP" Then Par = "1" : Exit Function
            If Parametro = "TPVENVSERV" Then Par = "N" : Exit Function
            If Parametro = "USUPASCTPV" Then Par = "S" : Exit Function
            If Parametro = "USUPASMTPV" Then Par = "N" : Exit Function
            If Parametro = "REMCONTAF" Then Par = "C" : Exit Function
            If Parametro = "FACTABO" Then Par = "N" : Exit Function
            If Parametro = "AMPENLCLI1" Then Par = "" : Exit Function
            If Parametro = "AMPENLCLI2" Then Par = "" : Exit Function
            If Parametro = "AMPENLCLI3" Then Par = "" : Exit Function
            If Parametro = "AMPENLPRO1" Then Par = "" : Exit Function
            If Parametro = "AMPENLPRO2" Then Par = "" : Exit Function
            If Parametro = "AMPENLPRO3" Then Par = "" : Exit Function
            If Parametro = "AMPFACCLI1" Then Par = "" : Exit Function
            If Parametro = "AMPFACCLI2" Then Par = "" : Exit Function
            If Parametro = "AMPCOBCLI1" Then Par = "" : Exit Function
            If Parametro = "AMPCOBCLI2" Then Par = "" : Exit Function
            If Parametro = "AMPREMCLI1" Then Par = "" : Exit Function
            If Parametro = "AMPREMCLI2" Then Par = "" : Exit Function
            If Parametro = "PENDWEB" Then Par = "N" : Exit Function
            If Parametro = "RECALWEB" Then Par = "N" : Exit Function
            If Parametro = "ACUPEDLOT" Then Par = "S" : Exit Function
            If Parametro = "CODARTPAT" Then Par = "" : Exit Function
            If Parametro = "ABRECAJON" Then Par = "S" : Exit Function
            If Parametro = "TECLADO" Then Par = "" : Exit Function
            If Parametro = "FABDATDF1" Then Par = "S" : Exit Function
            If Parametro = "LOTDESPIEC" Then Par = "N" : Exit Function
            If Parametro = "ENLCRC0" Then Par = "S" : Exit Function
            If Parametro = "ENLCPC0" Then Par = "S" : Exit Function
            If Parametro = "ENLCAC0" Then Par = "S" : Exit Function
            If Parametro = "FICHAUT" Then Par = "N" : Exit Function
            If Parametro = "ORDCOM" Then Par = "" : Exit Function
            If Parametro = "ENLCLIBLA" Then Par = "N" : Exit Function
            If Parametro = "UPCREGUL" Then Par = "S" : Exit Function
            If Parametro = "DEPURA" Then Par = "N" : Exit Function
            If Parametro = "TPVPANTA2" Then Par = "N" : Exit Function
            If Parametro = "VISTARDL" Then Par = "2" : Exit Function
            If Parametro = "ETIQMER" Then Par = "N" : Exit Function
            If Parametro = "FORCLIFAC" Then Par = "" : Exit Function
            If Parametro = "ENLCPCPEND" Then Par = "S" : Exit Function
            If Parametro = "NUMMANUALC" Then Par = "N" : Exit Function
            If Parametro = "EMADETADRC" Then Par = "N" : Exit Function
            If Parametro = "EMADETADPC" Then Par = "N" : Exit Function
            If Parametro = "PAGDOCIMP" Then Par = "N" : Exit Function
            If Parametro = "PESAJELEC" Then Par = "" : Exit Function
            If Parametro = "PESAJETIME" Then Par = "" : Exit Function
            If Parametro = "LOTDF1DF2" Then Par = "N" : Exit Function
            If Parametro = "CTRBORCFC" Then Par = "S" : Exit Function
            If Parametro = "CTRBORCFP" Then Par = "S" : Exit Function
            If Parametro = "FECLISIVA" Then Par = "A" : Exit Function
            If Parametro = "LISCFCR" Then Par = "" : Exit Function
            If Parametro = "LISCACR" Then Par = "" : Exit Function
            If Parametro = "IVA" Then Par = "0" : Exit Function
            If Parametro = "BRALETRO-USU" Then Par = "S" : Exit Function
            If Parametro = "EMAHTMLSN" Then Par = "N" : Exit Function
            If Parametro = "EMAHTML1" Then Par = "" : Exit Function
            If Parametro = "IV10" Then Par = "0" : Exit Function
            If Parametro = "IV11" Then Par = "0" : Exit Function
            If Parametro = "IV12" Then Par = "0" : Exit Function
            If Parametro = "IV13" Then Par = "0" : Exit Function
            If Parametro = "RQ10" Then Par = "0" : Exit Function
            If Parametro = "RQ11" Then Par = "0" : Exit Function
            If Parametro = "RQ12" Then Par = "0" : Exit Function
            If Parametro = "RQ13" Then Par = "0" : Exit Function
            If Parametro = "CC10" Then Par = "" : Exit Function
            If Parametro = "CC11" Then Par = "" : Exit Function
            If Parametro = "CC12" Then Par = "" : Exit Function
            If Parametro = "CC13" Then Par = "" : Exit Function
            If Parametro = "CR10" Then Par = "" : Exit Function
            If Parametro = "CR11" Then Par = "" : Exit Function
            If Parametro = "CR12" Then Par = "" : Exit Function
            If Parametro = "CR13" Then Par = "" : Exit Function
            If Parametro = "FACPRECLI" Then Par = "N" : Exit Function
            If Parametro = "SEGPASUSU" Then Par = "N" : Exit Function
            If Parametro = "DF1DF2" Then Par = "" : Exit Function
            If Parametro = "ENL-DIE" Then Par = "N" : Exit Function
            If Parametro = "PANTA2" Then Par = "N" : Exit Function
            If Parametro = "CLITARWEB" Then Par = "" : Exit Function
            ' The warning is shown only when Iniciando7 is False and SqlServer is False; in every
            ' case the unknown code returns "".
            If Iniciando7 = False Then If SqlServer = False Then MsgBox("AVISO: No existe el parámetro " & Parametro)
            Par = ""
            Exit Function
        End If
        ' The stored value is read from the column Caption, not from any row data.
        Dim Valor_Par As String = Par_Tab.Columns.Item(Parametro).Caption
        ' #NL# markers become line breaks for every code except those starting with EMA, which
        ' keep the marker text unchanged.
        If Mid(Parametro, 1, 3) <> "EMA" Then Valor_Par = Replace(Valor_Par, "#NL#", vbNewLine)
        ' Values containing "!P-" are passed as a whole to Traduce_Parametros before the remaining
        ' checks run.
        If InStr(Valor_Par, "!P-") > 0 Then Valor_Par = Traduce_Parametros(Valor_Par)
        ' For AEAT-prefixed codes, a stored "!B" in any letter case returns a single space and
        ' skips the final Cadena step.
        If Mid(Parametro, 1, 4) = "AEAT" Then If UCase(Valor_Par) = "!B" Then Par = " " : Exit Function
        ' When Glo_AgenteWeb starts with WAGE, three stored values are overridden. PORTA becomes
        ' S, CONTACYP becomes N, and TIE becomes Glo_AgenteWeb with every "WAGE" removed, so
        ' "WAGE12" gives "12". These overrides apply only to codes loaded in Par_Tab; a missing
        ' PORTA still takes its default N above.
        If Mid(Glo_AgenteWeb, 1, 4) = "WAGE" Then
            If Parametro = "PORTA" Then Valor_Par = "S"
            If Parametro = "TIE" Then Valor_Par = Replace(Glo_AgenteWeb, "WAGE", "")
            If Parametro = "CONTACYP" Then Valor_Par = "N"
        End If
        ' Every value that reaches this line, including the overridden ones, passes through Cadena
        ' before being returned.
        Return Cadena(Valor_Par)
    End Function
    ''' <summary>
    ''' Par_Tab must already be loaded, because unlike Par this routine does not check it for
    ''' Nothing. Whether the code exists is judged from the loaded columns, not from the database.
    ''' </summary>
    Sub Graba_Par(ByVal Parametro As String, ByVal WValor As String, Optional Usuario As String = "")
        If Par_Tab.Columns.IndexOf(Parametro) = -1 Then
            ' This condition differs from the one in Par: the warning is suppressed only when
            ' Iniciando7 is True and SqlServer is False.
            If (Iniciando7 And SqlServer = False) = False Then MsgBox("AVISO: No existe el parámetro " & Parametro)
        Else
            ' With no Usuario, the UPDATE matches every row with this CODPAR whatever its USUPAR.
            ' With a Usuario, only that user's row changes, and no row is written if that user has
            ' none. Single quotes are doubled so that a value such as O'Neil stays inside the SQL
            ' literal.
            If Usuario = "" Then
                Datos.Sql("UPDATE PAR SET VALPAR = '" & Replace(WValor, "'", "''") & "' WHERE CODPAR = '" & Replace(Parametro, "'", "''") & "'", "", False, True)
            Else
                Datos.Sql("UPDATE PAR SET VALPAR = '" & Replace(WValor, "'", "''") & "' WHERE USUPAR = '" & Replace(Usuario, "'", "''") & "' AND CODPAR = '" & Replace(Parametro, "'", "''") & "'", "", False, True)
            End If
        End If
        ' Runs even when the code was missing and nothing was written, so Par_Tab is reloaded
        ' after every call.
        Get_Par(True)
    End Sub
    ''' <summary>
    ''' Creates the parameter only when its column is absent from the loaded Par_Tab. Avisa only
    ''' controls whether an existing code is reported; otherwise it is silently skipped.
    ''' </summary>
    Sub Nuevo_Par(ByVal Parametro As String, ByVal WValor As String, ByVal Nombre As String, Optional ByVal Avisa As Boolean = False)
        If Par_Tab.Columns.IndexOf(Parametro) <> -1 Then
            If Avisa Then MsgBox("AVISO: el parámetro " & Parametro & " ya existe en la tabla PAR")
        Else
            ' New parameters are always stored under USUPAR 'XTODOS', with quotes doubled in the
            ' code, value and name.
            Datos.Sql("INSERT INTO PAR (USUPAR,CODPAR,VALPAR,NOMPAR) VALUES ('XTODOS','" & Replace(Parametro, "'", "''") & "','" & Replace(WValor, "'", "''") & "','" & Replace(Nombre, "'", "''") & "')", "", False, True)
        End If
    End Sub
End Module
