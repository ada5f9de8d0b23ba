' Loads screen definitions from a configuration database into shared in-memory tables, and
' supplies helpers for a fixed-width control caption and for numbers written with thousands dots
' and decimal commas. Carga_Panta_Config switches the shared connection to the configuration
' database when needed, then filters the requested screen list by access rules read from DsCFGPRE.
' It then queries form headers, fields, labels, buttons, grids, boxes and graph rows and appends
' them to DsFRM, DsTXT, DsLBL, DsBOT, DsLIS, DsCUA and DsGRA. Cierra_Base_Config must run on every
' exit after that switch so the saved Siempre_Abierta and SqlServer flags come back. The caption
' builder and its readers share fixed character offsets that must stay in step.
Partial Module Comun_Publico

    ''' <summary>
    ''' Returns True when no DsFRM row has this NOMFRM; single quotes are doubled so a name
    ''' containing a quote still forms a valid Select filter literal.
    ''' </summary>
    Function No_Cargada(ByVal Pantalla As String) As Boolean
        Dim Res As Boolean
        If UBound(DsFRM.Tables(0).Select("NOMFRM = '" + Replace(Pantalla, "'", "''") + "'")) = -1 Then
            Res = True
        Else
            Res = False
        End If
        Return Res
    End Function

    ''' <summary>
    ''' Panta holds one screen name or several joined by "|". Config_Conectado True means the caller
    ''' already holds the configuration connection, so nothing is switched or restored.
    ''' </summary>
    Sub Carga_Panta_Config(ByVal Panta As String, ByVal Config_Conectado As Boolean)

        Dim SqlServer_Sv As Boolean
        Dim Siempre_Abierta_Sv As Boolean
        Dim DsPASO As DataSet, Actual As DataRow

        ' Leaving here happens before any connection change, so nothing needs restoring.
        If Nada(Panta, False) Then Exit Sub

        '**************************************************************************************************
        ' ABRE BASE DE CONFIGURACION

        If Not Config_Sql And Not Config_Conectado Then
            ' An always-open connection is closed first because Conexion_Abre below opens the
            ' configuration one in its place.
            If Siempre_Abierta Then
                Conexion_Cierra(False)
            End If
            ' The current flags are saved so Cierra_Base_Config can put them back; meanwhile
            ' SqlServer is forced off and the connection kept open across the many Sel calls that
            ' follow.
            Siempre_Abierta_Sv = Siempre_Abierta
            SqlServer_Sv = SqlServer
            SqlServer = False
            Siempre_Abierta = True
            If Not Conexion_Siempre_Config Then Conecta(Genera_Cnn(Config_Path + "CONFIG.MDB", "S"))
            Conexion_Abre(True)
        End If

        '**************************************************************************************************
        ' LEE FICHERO DE ACCESOS (PANTALLAS SI Y NO)

        Dim RowsT As DataRow() = DsCFGPRE.Tables(0).Select("VALCFGPRE LIKE '%PANTALLA-%'", "VALCFGPRE")
        Dim Ind As Short
        Dim Partes As String
        Dim Clase As String
        Dim PaPartes() As String
        Dim Cuantas As Short

        ' The access lists are parsed only while both are still empty, so after a first call has
        ' filled them, later calls reuse them.
        If UBound(RowsT) <> -1 AndAlso Pantallas_No = "" And Pantallas_Si = "" Then
            For Ind = 0 To UBound(RowsT)
                'PantallaN=JalmeRa 8,FALLA,FACT,...
                Partes = Replace(Trim(RowsT(Ind).Item("VALCFGPRE")), vbCrLf, "")
                ' A value wrapped in parentheses is unwrapped, and the closing bracket is dropped
                ' only if present.
                If Mid(Partes, 1, 1) = "(" Then
                    Partes = Mid(Partes, 2, Len(Partes) - 1)
                    If Mid(Partes, Len(Partes), 1) = ")" Then
                        Partes = Mid(Partes, 1, Len(Partes) - 1)
                    End If
                End If
                ' Characters 5 to 15 hold the class tag and the rest holds the screen list; e.g.
                ' "(xxxxPANTALLA-N=A,B)" unwraps to "xxxxPANTALLA-N=A,B", giving Clase
                ' "PANTALLA-N=" and Partes "A,B".
                Clase = Mid(Partes, 5, 11)
                Partes = RTrim(Mid(Partes, 16, Len(Partes)))
                '=JalmeRa 8,FALLA,FACT,...
                Get_Partes(Partes)
                If Clase = "PANTALLA-N=" Then
                    ' A "*" in the deny list is final and later N entries are ignored; a first
                    ' entry of "*" yields ",*", which is normalized to "*".
                    If Pantallas_No = "*" Then
                    Else
                        Pantallas_No += "," + UCase(Partes)
                        If Pantallas_No = ",*" Then
                            Pantallas_No = "*"
                        End If
                    End If
                ElseIf Clase = "PANTALLA-S=" Then
                    Pantallas_Si += "," + UCase(Partes)
                End If
            Next
        End If

        If Pantallas_No <> "" Or Pantallas_Si <> "" Then
            PaPartes = Get_Campos(Panta)
            Cuantas = UBound(PaPartes)
            For Ind = 1 To Cuantas
                If Not Pantalla_Autorizada(PaPartes(Ind)) Then
                    ' Wrapping in pipes makes the match whole-name only: with "A|B|C" and B
                    ' refused, "|A|B|C|" becomes "|A||C|" and then "A||C"; the doubled pipe is
                    ' collapsed below.
                    Panta = Replace("|" + Panta + "|", "|" + PaPartes(Ind) + "|", "||")
                    Panta = Mid(Panta, 2, Len(Panta) - 2)
                End If
            Next
            ' When more than one name remains, the allowed screens are appended with commas turned
            ' into pipes; "A||C" plus ",X" gives "A||C||X", which the loop below reduces to
            ' "A|C|X".
            If InStr(Panta, "|") > 0 Then
                Panta += "|" + Replace(Pantallas_Si, ",", "|")
            End If
            ' If every screen was refused, the connection is restored and nothing is loaded.
            If Panta = "" Then
                Cierra_Base_Config(Config_Conectado, Siempre_Abierta_Sv, SqlServer_Sv)
                Exit Sub
            End If
        End If
        ' Repeats because one Replace pass turns "|||" into "||", not "|".
        Do While InStr(Panta, "||") > 0
            Panta = Replace(Panta, "||", "|")
        Loop

        '**************************************************************************************************
        ' LEE CABECERA-FORMSS

        DsPASO = Sel("SELECT NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, POXFRM, POYFRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM, " +
           "ESTFRM, TIPFRM, T00FRM, T01FRM, T02FRM, T03FRM, T04FRM, T05FRM, T06FRM, T07FRM, T08FRM, T09FRM, T10FRM, " +
           "T11FRM, T12FRM, T13FRM, T14FRM, T15FRM, T16FRM, T17FRM, T18FRM, T19FRM, T20FRM, AIAFRM, AFAFRM, AIMFRM, AFMFRM, AIBFRM, AFBFRM, IMAFRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, " +
           "TLYFRM, SELFRM, CONFRM, CFOFRM, TSEFRM, NSEFRM, POSFRM, FOCFRM, PASFRM, DATFRM, TECFRM, ABRFRM, ACIFRM, AAGFRM, " +
           "ADGFRM, FSEFRM, FOAFRM, FOMFRM, ACLFRM, CORFRM, ACVFRM, FOBFRM, ATAFRM, PA1FRM, PA2FRM, AVIFRM, COLFRM, COFFRM, CLLFRM, CFLFRM, CLSFRM, CFSFRM, FNOFRM, FTIFRM, FTAFRM, AACFRM, " +
            "AATFRM, SEUFRM, CLTFRM, CFTFRM FROM FRM WHERE " + Quita_and(Construct(Panta, "NOMFRM", "A", False)), "", Config_ConnSql, False, False, "", "", False)
        ' Only this first query checks for a missing result table; the user is told and the
        ' connection restored before leaving.
        If DsPASO.Tables.Count = 0 Then
            MsgBox("No se pudo cargar la pantalla " + Panta)
            Cierra_Base_Config(Config_Conectado, Siempre_Abierta_Sv, SqlServer_Sv)
            Exit Sub
        End If
        ' Rows are copied by ItemArray, which is positional, so each SELECT column order must
        ' match the columns of its target table.
        For Each Actual In DsPASO.Tables(0).Rows
            Version7.QuitarNulos(Actual, True, False, "")
            DsFRM.Tables(0).Rows.Add(Actual.ItemArray)
        Next
        DsPASO = Nothing

        '**************************************************************************************************
        ' LEE CAMPOS-CAMPOS

        DsPASO = Sel("SELECT FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, " +
            "MAXTXT, TIPTXT, FORTXT, CARTXT, VISTXT, DEFTXT, EN1TXT, EN2TXT, EN3TXT, EN4TXT, CALTXT, " +
            "MIVTXT, MAVTXT, OPTTXT, OBLTXT, ACTTXT, BORTXT, FNOTXT, FTATXT, FTITXT, WI1TXT, WI2TXT, " +
            "ACATXT, ACMTXT, ACETXT, ACDTXT, LISTXT, COLTXT, CLETXT, COFTXT, CLDTXT, CFDTXT, ANTTXT, SIGTXT, " +
            "REPTXT, BUSTXT, CONTXT, ORTTXT FROM TXT WHERE CARTXT = 'S' " + Construct(Panta, "FRMTXT", "A", False), "", Config_ConnSql, False, False, "", "", False)
        For Each Actual In DsPASO.Tables(0).Rows
            ' With USATIPO1=N in Accesos_Varios, single-character fields whose names start TIP,
            ' VA1, VD1 or TI1 are hidden. TIPCES, TIPDEVE and TIPFIN on M-CES are exempt. The
            ' exemption for U-CFG and U-CFG-WEB compares the whole Panta string, so it applies
            ' only when that is the sole screen loaded.
            If InStr(Accesos_Varios, "USATIPO1=N") > 0 And Panta <> "U-CFG-WEB" And Panta <> "U-CFG" Then
                If Mid(Actual.Item("NOMTXT"), 1, 3) = "TIP" And
                        Actual.Item("MAXTXT") = 1 AndAlso
                        Not (Actual.Item("NOMTXT") = "TIPCES" Or Actual.Item("NOMTXT") = "TIPDEVE") And
                        Not (Actual.Item("FRMTXT") = "M-CES" And Actual.Item("NOMTXT") = "TIPFIN") Then
                    Actual.Item("VISTXT") = "N"
                End If
                If Mid(Actual.Item("NOMTXT"), 1, 3) = "VA1" And Actual.Item("MAXTXT") = 1 Then
                    Actual.Item("VISTXT") = "N"
                End If
                If Mid(Actual.Item("NOMTXT"), 1, 3) = "VD1" And Actual.Item("MAXTXT") = 1 Then
                    Actual.Item("VISTXT") = "N"
                End If
                If Mid(Actual.Item("NOMTXT"), 1, 3) = "TI1" And Actual.Item("MAXTXT") = 1 Then
                    Actual.Item("VISTXT") = "N"
                End If
            End If
            DsTXT.Tables(0).Rows.Add(Actual.ItemArray)
        Next
        DsPASO = Nothing
        '**************************************************************************************************
        ' LEE LABELS-LABELS

        DsPASO = Sel("SELECT FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, " +
            "MAXLBL, TIPLBL, FORLBL, CARLBL, VISLBL, MODLBL, TXTLBL, ENLLBL, CALLBL, " +
            "FONLBL, BORLBL, AJULBL, FNOLBL, FTALBL, FTILBL, COLLBL, COFLBL FROM LBL WHERE CARLBL = 'S' " + Construct(Panta, "FRMLBL", "A", False), "", Config_ConnSql, False, False, "", "", False)
        For Each Actual In DsPASO.Tables(0).Rows
            If InStr(Accesos_Varios, "USATIPO1=N") > 0 Then
                ' Labels starting TIP are hidden under the same setting, with no length condition,
                ' no screen exemption and their own exception list.
                If Mid(Actual.Item("NOMLBL"), 1, 3) = "TIP" Then
                    'MATRIZ-CON-EXCEPCIONES
                    If Not (Actual.Item("NOMLBL") = "TIPCLI" Or Actual.Item("NOMLBL") = "TIPPRO" Or Actual.Item("NOMLBL") = "TIPCES" Or
                            (Actual.Item("FRMLBL") = "M-CES" And Actual.Item("NOMLBL") = "TIPFIN")) Then
                        Actual.Item("VISLBL") = "N"
                    End If
                End If
            End If
            DsLBL.Tables(0).Rows.Add(Actual.ItemArray)
        Next
        DsPASO = Nothing
        '**************************************************************************************************
        ' LEE BOTONES-BOTONES

        DsPASO = Sel("SELECT FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, MAXBOT, TIPBOT, " +
            "FORBOT, CARBOT, VISBOT, MODBOT, DEFBOT, ENLBOT, TXTBOT, BORBOT, IMABOT, CAMBOT, ACCBOT, " +
            "ACTBOT, COLBOT, COFBOT, PASBOT, FNOBOT, FTIBOT, FTABOT, AC1BOT, ORTBOT FROM BOT WHERE CARBOT = 'S' " + Construct(Panta, "FRMBOT", "A", False), "", Config_ConnSql, False, False, "", "", False)
        For Each Actual In DsPASO.Tables(0).Rows
            ' Buttons, grids, boxes and graph rows below are copied without any change.
            DsBOT.Tables(0).Rows.Add(Actual.ItemArray)
        Next
        DsPASO = Nothing

        '**************************************************************************************************
        ' LEE GRID-LISTADOS

        DsPASO = Sel("SELECT FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, " +
            "SELLIS, CONLIS, TSELIS, NSELIS, CARLIS, FSELIS, ACCLIS, FOALIS, ULTLIS, ACMLIS, " +
            "CORLIS, AACLIS, ADOLIS, PA1LIS, PA2LIS, COLLIS, COFLIS, CSLLIS, CSFLIS, AAGLIS, " +
            "FNOLIS, FTILIS, FTALIS, AANLIS, BORLIS, BDALIS, INSLIS, ORTLIS, CFTLIS, CLTLIS FROM LIS WHERE CARLIS = 'S' " + Construct(Panta, "FRMLIS", "A", False), "", Config_ConnSql, False, False, "", "", False)
        For Each Actual In DsPASO.Tables(0).Rows
            DsLIS.Tables(0).Rows.Add(Actual.ItemArray)
        Next
        DsPASO = Nothing
        '**************************************************************************************************
        ' LEE CUADRO-CUADROS 
        DsPASO = Sel("SELECT FRMCUA, NOMCUA, TXTCUA, TABCUA, CARCUA, POXCUA, POYCUA, TAXCUA, TAYCUA, FNOCUA, " +
           "FTACUA, FTICUA, O01CUA, O02CUA, O03CUA, O04CUA, O05CUA, O06CUA, O07CUA, O08CUA, O09CUA, O10CUA, " +
           "ACTCUA, VISCUA FROM CUA WHERE CARCUA = 'S' " + Construct(Panta, "FRMCUA", "A", False), "", Config_ConnSql, False, False, "", "", False)
        For Each Actual In DsPASO.Tables(0).Rows
            DsCUA.Tables(0).Rows.Add(Actual.ItemArray)
        Next
        DsPASO = Nothing
        '**************************************************************************************************
        ' LEE GRAFICO-GRAFICOS 

        DsPASO = Sel("SELECT FRMGRA, LINGRA, TABGRA, GRAGRA, COLGRA, ANCGRA, CORGRA, CARGRA, IMAGRA FROM GRA WHERE CARGRA = 'S' " +
            Construct(Panta, "FRMGRA", "A", False), "", Config_ConnSql, False, False, "", "", False)
        For Each Actual In DsPASO.Tables(0).Rows
            DsGRA.Tables(0).Rows.Add(Actual.ItemArray)
        Next
        DsPASO = Nothing

        '**************************************************************************************************
        ' CIERRA BASES DE CONFIG

        Cierra_Base_Config(Config_Conectado, Siempre_Abierta_Sv, SqlServer_Sv)

    End Sub

    ''' <summary>
    ''' Acts only under the same condition that made Carga_Panta_Config switch. It closes the
    ''' configuration connection and restores both flags, and unless Conexion_Siempre_Config is set
    ''' it rebuilds the connection through Genera_Cnn and Conexion_Config with empty arguments
    ''' before reopening it.
    ''' </summary>
    Private Sub Cierra_Base_Config(ByVal Config_Conectado As Boolean, ByVal Siempre_Abierta_Sv As Boolean, ByVal SqlServer_Sv As Boolean)

        If Not Config_Sql And Not Config_Conectado Then
            Conexion_Cierra(True)
            Siempre_Abierta = Siempre_Abierta_Sv
            SqlServer = SqlServer_Sv
            If Not Conexion_Siempre_Config Then
                Conecta(Genera_Cnn("", ""))
                Conexion_Config("")
                Conexion_Abre(False)
            End If
        End If

    End Sub

    Function Comprueba_Migracion_Nuevo_Servidor() As Boolean

        'Por cambio de servidor tenemos que configurar el SOFYSSQL.TXT

        Dim Dev As Boolean = False
        Dim Linea As String

        ' True requires three things: Glo_Dns names a specific host, more than one USU row has
        ' PASUSU set to either marker value, and Glo_Catalogo is in the fixed list.
        If InStr(UCase(Glo_Dns), "SERVIDOR-ANTIGUO.EXAMPLE") > 0 Then
            If Sel("SELECT COUNT(*) FROM USU WHERE (PASUSU = 'NOUSAR' OR PASUSU = 'NOENTRAR')", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 1 Then
                ' Commas around both the list and the catalog make the test match whole entries
                ' only.
                If InStr("," + "CLAVES,CLIENTEG,CC88,CLIENTEA,CLIENTEB,FALLA,INMOB,JC88,CLIENTEC,CLIENTEH,CLIENTEI,PR88,CLIENTED,CLIENTEE,CLIENTEF,SOURCING,TPV001,TPV002,TPV003,", "," + Glo_Catalogo + ",") > 0 Then
                    Dev = True
                End If
            End If
        End If

        If Dev Then
            MsgBox("AVISO IMPORTANTE. Se ha configurado el acceso a " + Glo_Catalogo + " en el nuevo servidor Braletro" + vbCr + vbCr + "Se interrumpirá ahora la aplicación" + vbCr + vbCr + "Vuelva a entrar con las claves de acceso habituales", MsgBoxStyle.Information)

            ' The file is first copied to a .SEG backup, which is read line by line while the
            ' original is rewritten, and the backup is deleted once both are closed.
            FileCopy(Glo_Path + "SOFYSSQL.TXT", Glo_Path + "SOFYSSQL.SEG")

            FileOpen(1, Glo_Path + "SOFYSSQL.SEG", OpenMode.Input)
            FileOpen(2, Glo_Path + "SOFYSSQL.TXT", OpenMode.Output)

            Do While Not EOF(1)
                Linea = LineInput(1)
                ' Lines whose first character is "-" are kept as they are; every other line naming
                ' the host is replaced by a SQLSERVER line built for the current catalog.
                If InStr(UCase(Linea), "SERVIDOR-ANTIGUO.EXAMPLE") > 0 AndAlso Mid(Linea, 1, 1) <> "-" Then
                    Linea = "SQLSERVER|servidor-nuevo.example,1433|" _
                        + Glo_Catalogo + "|user" + LCase(Glo_Catalogo) + "|" _
                        + Mod_Catalogo_Usuario_Password(LCase(Glo_Catalogo), "user" + LCase(Glo_Catalogo) + "1234")
                End If
                PrintLine(2, Linea)
            Loop
            FileClose(1)
            FileClose(2)
            Kill(Glo_Path + "SOFYSSQL.SEG")
        End If

        Return Dev

    End Function

    ''' <summary>
    ''' The readers below take the tab from characters 1-2, the index from 3-7, the list from 8-17
    ''' (trimmed) and the flag from character 18, so these formato widths must keep those positions.
    ''' </summary>
    Function Campos_Caption(ByVal Campos_Tab As Short, ByVal Campos_Ind As Short, Optional ByVal Campos_Lis As String = "", Optional ByVal Campos_Mod As String = "") As String

        Return formato(Campos_Tab, "00", 0) + formato(Campos_Ind, "00000", 0) + formato(Campos_Lis, "", 10) + formato(Campos_Mod, "", 1)

    End Function

    Function Campos_Tab(ByVal Caption As String) As Short

        ' Val returns 0 for non-numeric text; e.g. for caption "0300042GRID1     1" this gives 3,
        ' and Campos_Ind gives 42.
        Return Val(Mid(Caption, 1, 2))

    End Function

    Function Campos_Ind(ByVal Caption As String) As Integer

        Return Val(Mid(Caption, 3, 5))

    End Function

    Function Campos_Lis(ByVal Caption As String) As String

        Return Trim(Mid(Caption, 8, 10))

    End Function

    Function Campos_Mod_Txt(ByVal Caption As String) As String

        Return Mid(Caption, 18, 1)

    End Function

    Function Campos_Mod(ByVal Caption As String) As Boolean

        ' Only "1" counts as set; any other character, or a caption shorter than 18, gives False.
        If Mid(Caption, 18, 1) = "1" Then
            Return True
        End If

        Return False

    End Function

    Function Set_Campos_Mod(ByVal Caption As String, ByVal Si_No As Boolean, ByVal Nombre As String) As String

        If Si_No Then
            ' Only character 18 is rewritten and the rest kept; with a caption shorter than 17
            ' characters the flag lands right after its end.
            Set_Campos_Mod = Mid(Caption, 1, 17) + "1" + Mid(Caption, 19, 2000)
        Else
            Set_Campos_Mod = Mid(Caption, 1, 17) + "0" + Mid(Caption, 19, 2000)
        End If
        Exit Function

    End Function

    ''' <summary>
    ''' Keeps only digits, dots and commas, then drops dots as thousands separators and turns the
    ''' comma into the decimal point; "1.234,5 €" becomes "1234.5", giving 1234.5. A minus sign is
    ''' discarded, so "-5" gives 5.
    ''' </summary>
    Function Valor_Numerico(ByVal Tira) As Double
        'Obtiene el Valor Numerico de la cadena numerica, sin importar el formato 
        'para pasarlo a convesion a Val, devuelve el Val(..) del valor obtenido
        'En stos casos intervienen " . " y " , " 
        Dim Res As String = ""
        Dim Li As Short
        For Li = 1 To Len(Tira)
            If IsNumeric(Mid(Tira, Li, 1)) Or Mid(Tira, Li, 1) = "." Or Mid(Tira, Li, 1) = "," Then
                Res &= Mid(Tira, Li, 1)
            End If
        Next
        ' Val stops at a second decimal point, so "1,2,3" becomes "1.2.3" and yields 1.2.
        Return Val(Replace(Replace(Res, ".", ""), ",", "."))
    End Function

    ''' <summary>
    ''' Converts without filtering: DBNull gives 0, and "1.234,56" gives 1234.56. Val stops at the
    ''' first character that is not numeric, so "12 kg" gives 12.
    ''' </summary>
    Function Valor(ByVal Tira) As Double

        'Si cabe punto esta en formato con punto de millar y coma decimal

        If Tira Is DBNull.Value Then
            Return 0
        Else
            Return Val(Replace(Replace(Tira, ".", ""), ",", "."))
        End If

    End Function

    ''' <summary>
    ''' Rounds to two decimals: strings go through Valor first, other values are formatted directly,
    ''' and the formatted text is converted back to Double; "1.234,567" gives 1234.567, formatted as
    ''' "1234.57".
    ''' </summary>
    Function Valor_00(ByVal Numero) As Double

        If Numero Is DBNull.Value Then
            Return 0
        ElseIf Trim(Numero) = "" Then
            Return 0
        ElseIf Numero.GetType().ToString() = "System.String" Then
            Return Format(Valor(Numero), "#########0.00")
        Else
            Return Format(Numero, "#########0.00")
        End If

    End Function

    ''' <summary>
    ''' Same as Valor_00 but with three decimals; 2.71828 is formatted as "2.718".
    ''' </summary>
    Function Valor_000(ByVal Numero) As Double

        If Numero Is DBNull.Value Then
            Return 0
        ElseIf Trim(Numero) = "" Then
            Return 0
        ElseIf Numero.GetType().ToString() = "System.String" Then
            Return Format(Valor(Numero), "########0.000")
        Else
            Return Format(Numero, "########0.000")
        End If

    End Function

End Module
