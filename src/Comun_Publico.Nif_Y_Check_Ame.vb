' Builds Spanish NIF check letters with the mod-23 table, tests whether text has NIF shape, resets
' two shared scratch arrays, and applies pending DsAME rows to the database. Check_Ame walks DsAME
' and picks the rows above the stored BRALETRO-AME level whose client field matches this
' installation. Each picked row runs one of three actions: rewriting per-user CFGPRE settings,
' executing SQL text, or dispatching a FUN- instruction. One of those instructions calls
' Datos_Listado to create or label CFGLIS rows. Afterwards the level of the last examined row is
' written back to BRALETRO-AME so later runs skip it, and DsAME is cleared.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports Prinerex.Cursors
Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.DatePicker
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports CrystalDecisions.Shared
Imports AxEpelOcx
Imports System.Diagnostics.Eventing

Partial Module Comun_Publico

    Public Num_Comun(Max_Comun) As Double      'Variables numéricas a emplear en formularios  311220
    Public Txt_Comun(Max_Comun) As String      'Variables alfanuméricas a emplear según necesidades de cada forumulario

    ''' <summary>
    ''' Takes the first eight characters. If they are not numeric the input comes back unchanged;
    ''' otherwise the result is those characters plus a letter picked by their value mod 23.
    ''' Example: "12345678" gives 12345678 mod 23 = 14, so the result is "12345678Z". Anything past
    ''' the eighth character, such as an existing letter, is dropped. Shorter numeric input gets no
    ''' zero padding: "1234" gives 1234 mod 23 = 15, so "1234S".
    ''' </summary>
    Public Function Nif(ByVal Wnif As String) As String
        Dim Letra_Nif, Num_Nif, WNif_Salida As String

        Letra_Nif = ""
        WNif_Salida = Wnif
        Num_Nif = Mid(Wnif, 1, 8)
        If Not IsNumeric(Num_Nif) Then Return WNif_Salida

        If IsNumeric(Num_Nif) Then
            Select Case CInt(CDbl(Num_Nif) Mod 23)
                Case 0
                    Letra_Nif = "T"
                Case 1
                    Letra_Nif = "R"
                Case 2
                    Letra_Nif = "W"
                Case 3
                    Letra_Nif = "A"
                Case 4
                    Letra_Nif = "G"
                Case 5
                    Letra_Nif = "M"
                Case 6
                    Letra_Nif = "Y"
                Case 7
                    Letra_Nif = "F"
                Case 8
                    Letra_Nif = "P"
                Case 9
                    Letra_Nif = "D"
                Case 10
                    Letra_Nif = "X"
                Case 11
                    Letra_Nif = "B"
                Case 12
                    Letra_Nif = "N"
                Case 13
                    Letra_Nif = "J"
                Case 14
                    Letra_Nif = "Z"
                Case 15
                    Letra_Nif = "S"
                Case 16
                    Letra_Nif = "Q"
                Case 17
                    Letra_Nif = "V"
                Case 18
                    Letra_Nif = "H"
                Case 19
                    Letra_Nif = "L"
                Case 20
                    Letra_Nif = "C"
                Case 21
                    Letra_Nif = "K"
                Case 22
                    Letra_Nif = "E"
                Case 23
                    Letra_Nif = "T"
            End Select

            WNif_Salida = Num_Nif & Letra_Nif
        End If
        Return WNif_Salida
    End Function
    ''' <summary>
    ''' True when the first eight characters are numeric and the last character is not. Length is
    ''' not checked, so "12345678Z" and "123456789A" both pass. "12345678" fails because its last
    ''' character is a digit, and an empty string fails the numeric test.
    ''' </summary>
    Public Function Es_Un_Nif(ByVal Wnif As String) As Boolean
        Dim WNif_Salida As String

        WNif_Salida = Mid(Wnif, 1, 8)

        If IsNumeric(WNif_Salida) Then
            WNif_Salida = Mid(Wnif, Len(Wnif), 1)
            If Not IsNumeric(WNif_Salida) Then
                Es_Un_Nif = True
            Else
                Es_Un_Nif = False
            End If
        Else
            Es_Un_Nif = False
        End If

    End Function

    ''' <summary>
    ''' Clears only slots 1 to 20 of Num_Comun and Txt_Comun; slot 0 and any slot above 20 keep
    ''' whatever they held.
    ''' </summary>
    Public Sub Inicia_Comun()
        Dim X As Integer

        For X = 1 To 20
            Num_Comun(X) = 0
            Txt_Comun(X) = ""
        Next
    End Sub
    ''' <summary>
    ''' DsAME must be loaded before the call. CompruebaListados both widens which rows are examined
    ''' and is passed on to Datos_Listado, where it chooses how existing descriptions are updated.
    ''' </summary>
    Public Sub Check_Ame(ByVal CompruebaListados As Boolean)
        Dim Fin As Boolean
        Dim X, Max_Ame As Double
        Dim J As Integer
        Dim Dr_Ame, Dr_Con, Dr_Sel As DataRow
        Dim Vec() As String
        Dim Hay_Cambios As Boolean
        Dim Ds_Vi, Ds_Aux As DataSet

        ' Updates are applied unless BRALETRO-ACT is N.
        If Not Par("BRALETRO-ACT") = "N" Then
            ' A level below 100 abandons the whole pass before any row is touched.
            Max_Ame = Valor_00(Par("BRALETRO-AME"))
            If Max_Ame < 100 Then
                MsgBox("AVISO IMPORTANTE: " & "No se ha detectado versión BRALETRO-AME. Se interrumpirá la comprobación de AMEDIDA")
                Exit Sub
            End If
            If Max_Ame < 878 Then
                Sql("DELETE FROM PAR WHERE CODPAR = 'GAR'", "", False, True)
                Sql("DELETE FROM PAR WHERE CODPAR = 'DES-FIJA'", "", False, True)
            End If
            Hay_Cambios = False
Repite:
            For Each Dr_Ame In DsAME.Tables(0).Rows
                ' A row is examined when its CODAME is above the stored level. With
                ' CompruebaListados set, it is also examined when its VALAME holds FUN-DATOSLISTA,
                ' whatever its code, so listing rows can be replayed.
                If Dr_Ame!CODAME > Max_Ame Or (CompruebaListados And InStr(Dr_Ame!VALAME, "FUN-DATOSLISTA") > 0) Then
                    ' Fin collects the client categories that match this installation, and each
                    ' test below can only set it. The exception is the WAPP prefix, which clears
                    ' it again before the comma list and the company-name check.
                    Fin = False
                    If (Cadena(Dr_Ame!CLIAME) = "ACCESS" And Not SqlServer) Then Fin = True
                    If (Cadena(Dr_Ame!CLIAME) = "SQLSERVER" And SqlServer) Then Fin = True
                    If Cadena(Dr_Ame!CLIAME) = "PORTATILES" And Par("PORTA") = "S" Then Fin = True
                    If (Cadena(Dr_Ame!CLIAME) = "TALLAS" And (Pantalla_Inicial = "PRIN-TPVTC" Or Pantalla_Inicial = "PRIN-TALL")) Then
                        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then MsgBox(Glo_Empresa & " Realizando " & Dr_Ame!VALAME & " para clientes de TALLAS ")
                        Fin = True
                    End If
                    If (Cadena(Dr_Ame!CLIAME) = "TALLASTPV" And Pantalla_Inicial = "PRIN-TPVTC") Then
                        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then MsgBox(Glo_Empresa & " Realizando " & Dr_Ame!VALAME & " para clientes de TALLASTPV ")
                        Fin = True
                    End If


                    If Cadena(Dr_Ame!CLIAME) = "PORTACCH" And (Empresa("MELRILIX") Or Mid(Glo_EmpDir, 1, 2) = "CC") And Par("PORTA") = "S" Then Fin = True
                    If Cadena(Dr_Ame!CLIAME) = "PORTACEL" And (Empresa("CELDA") Or Mid(Glo_EmpDir, 1, 2) = "JC") And Par("PORTA") = "S" Then Fin = True
                    If Cadena(Dr_Ame!CLIAME) = "PORTAPRO" And (Empresa("BRASADEX") Or Mid(Glo_EmpDir, 1, 2) = "PR") And Par("PORTA") = "S" Then Fin = True
                    If Mid(Cadena(Dr_Ame!CLIAME), 1, 4) = "WAPP" Then Fin = False
                    ' A comma-separated CLIAME applies the row when any listed name passes
                    ' Empresa; the loop starts at index 1, as the USUAME split below does.
                    If InStr(Dr_Ame!CLIAME, ",") > 0 Then
                        Vec = Get_Campos_Coma(Dr_Ame!CLIAME)
                        For J = 1 To UBound(Vec)
                            If Empresa(Vec(J)) Then Fin = True
                        Next
                    End If
                    ' The row runs when CLIAME names this company directly or a category test
                    ' above matched; otherwise it is skipped but still advances X below.
                    If Empresa(Dr_Ame!CLIAME) Or Fin Then
                        If Max_Ame = 879 Then
                            'Comprobamos si ya se hizo el parámetro DES-FIJA
                            Ds_Aux = Sel("SELECT * FROM PAR WHERE CODPAR = 'DES-FIJA'", "", "", False, False, "", "", False)
                            If Ds_Aux.Tables(0).Rows.Count = 1 Then
                                Max_Ame += 1
                                ' With level 879 and DES-FIJA already present, the level becomes
                                ' 880 and the scan restarts from the first row, so rows up to 880
                                ' are skipped. This can happen only once, because the level no
                                ' longer equals 879. Hay_Cambios and X keep their values across the
                                ' restart.
                                GoTo Repite
                            End If
                        End If
                        ' Rows with both USUAME and CLAAME set are per-user settings, and USUAME
                        ' is a comma list of users. For each user the CFGPRE entry under CLAAME is
                        ' deleted and, unless VALAME is BORRA, recreated with VALAME, so BORRA
                        ' removes the setting outright.
                        If Not Nada(Dr_Ame!USUAME, False) And Not Nada(Dr_Ame!CLAAME, False) Then 'Es un configurador
                            Dim Vec2() As String
                            Vec2 = Get_Campos_Coma(Dr_Ame!USUAME)
                            For J = 1 To UBound(Vec2)
                                Sql("DELETE FROM CFGPRE WHERE USUCFGPRE = '" & Vec2(J) & "' AND CLACFGPRE = '" & Dr_Ame!CLAAME & "'", "", False, True)
                                If Dr_Ame!VALAME <> "BORRA" Then
                                    Sql("INSERT INTO CFGPRE (USUCFGPRE, CLACFGPRE, VALCFGPRE) VALUES ('" & Vec2(J) & "','" & Dr_Ame!CLAAME & "','" & Dr_Ame!VALAME & "')", "", False, True)
                                End If
                            Next
                            Hay_Cambios = True  'Dice que se hicieron modificaciones para generar el aviso de salir y entrar
                        Else
                            ' InStr returns positions, and Or on them is nonzero when any keyword
                            ' occurs. Text containing any of these statement words is therefore
                            ' run as SQL through Arregla_Sql.
                            If InStr(Cadena(Dr_Ame!VALAME), "IF EXISTS ") Or InStr(Cadena(Dr_Ame!VALAME), "CREATE ") Or InStr(Cadena(Dr_Ame!VALAME), "DELETE ") Or InStr(Cadena(Dr_Ame!VALAME), "ALTER ") Or InStr(Cadena(Dr_Ame!VALAME), "UPDATE ") Or InStr(Cadena(Dr_Ame!VALAME), "INSERT ") Then
                                ' The development reminder shows once per session, because the
                                ' marker text written into Glo_Avisos makes the first InStr test
                                ' fail on later rows.
                                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                                    '10/06/2013 Tan solo se deja el valor para un cliente, si no provocaria cuelgos en modo desarrollo
                                    'antes de general el Comun_Prv_Cambio el Check_Ptes le estaba haciendo un alter column con un texto
                                    'temporal para el valor 2. (dar tienpomedio)
                                    'Y daba error al hacerse diversas veces
                                    If InStr(Glo_Avisos, "(FUN-COMPROB-VI=)", CompareMethod.Binary) = 0 And (InStr(UCase(Arregla_Sql(Dr_Ame!VALAME)), "ALTER ") > 0 And InStr(UCase(Arregla_Sql(Dr_Ame!VALAME)), " ADD ") > 0) Then
                                        MsgBox("AVISO IMPORTANTE: " & "RECUERDA CREAR UN AMEDIDA PARA EL CLIENTE " & vbCrLf & vbCrLf & Cadena(Dr_Ame!CLIAME) & vbCrLf & vbCrLf & "(FUN-COMPROB-VI=)")
                                        Glo_Avisos = "AVISADO (FUN-COMPROB-VI=)"
                                    End If
                                End If
                                Sql(Arregla_Sql(Dr_Ame!VALAME), "", False, True)
                                Hay_Cambios = True  'Dice que se hicieron modificaciones para generar el aviso de salir y entrar
                            Else
                                If InStr(Cadena(Dr_Ame!VALAME), "FUN-") Then   'it is an amedida function
                                    ' Instructions have a fixed 15-character head such as
                                    ' FUN-DATOSLISTA=. The arguments after it are split by
                                    ' Get_Campos into Vec(1), Vec(2) and so on.
                                    Vec = Get_Campos(Mid(Dr_Ame!VALAME, 16, 250))
                                    Select Case Mid(Dr_Ame!VALAME, 1, 15)
                                        Case "FUN-AÑADELISTA="
                                            ' Adds item Vec(2) to the first CFGPRE row keyed
                                            ' Vec(1).SELLIS, skipping it when that text already
                                            ' appears. The matching NSELIS and TSELIS rows get an
                                            ' empty entry and a 0 appended, so the three
                                            ' pipe-separated lists keep the same number of
                                            ' entries.
                                            Ds_Aux = Sel("SELECT * FROM CFGPRE WHERE CLACFGPRE = '" & Vec(1) & ".SELLIS'", "", "", False, False, "", "", False)
                                            If Ds_Aux.Tables(0).Rows.Count > 0 Then
                                                If InStr(Cadena(Ds_Aux.Tables(0).Rows(0)!VALCFGPRE), Vec(2)) = 0 Then
                                                    Ds_Aux.Tables(0).Rows(0)!VALCFGPRE = Quita_Parentesis(Cadena(Ds_Aux.Tables(0).Rows(0)!VALCFGPRE)) & "|" & Vec(2)
                                                    Graba("CFGPRE", Ds_Aux.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                                                    Ds_Aux = Sel("SELECT * FROM CFGPRE WHERE CLACFGPRE = '" & Vec(1) & ".NSELIS'", "", "", False, False, "", "", False)
                                                    If Ds_Aux.Tables(0).Rows.Count > 0 Then
                                                        Ds_Aux.Tables(0).Rows(0)!VALCFGPRE = Quita_Parentesis(Cadena(Ds_Aux.Tables(0).Rows(0)!VALCFGPRE)) & "|"
                                                        Graba("CFGPRE", Ds_Aux.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                                                    End If
                                                    Ds_Aux = Sel("SELECT * FROM CFGPRE WHERE CLACFGPRE = '" & Vec(1) & ".TSELIS'", "", "", False, False, "", "", False)
                                                    If Ds_Aux.Tables(0).Rows.Count > 0 Then
                                                        Ds_Aux.Tables(0).Rows(0)!VALCFGPRE = Quita_Parentesis(Cadena(Ds_Aux.Tables(0).Rows(0)!VALCFGPRE)) & "|0"
                                                        Graba("CFGPRE", Ds_Aux.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                                                    End If
                                                End If
                                            End If
                                        ' Vec(1), Vec(2) and Vec(3) are the user, the listing name
                                        ' and the description.
                                        Case "FUN-DATOSLISTA="
                                            Datos_Listado(CompruebaListados, Vec(1), Vec(2), Vec(3))
                                        Case "FUN-CFGPRE-M01="
                                            ' Appends Vec(2) to every user's SELLIS key matching
                                            ' LIS.%Vec(1).SELLIS that does not yet hold |Vec(2).
                                            ' The same user's NSELIS and TSELIS keys are built by
                                            ' cutting the six characters SELLIS off the key. For
                                            ' example, LIS.X.SELLIS gives LIS.X.NSELIS and
                                            ' LIS.X.TSELIS, and each gets an empty entry and a 0
                                            ' so the lists stay aligned.
                                            Ds_Vi = Sel("SELECT * FROM CFGPRE WHERE CLACFGPRE LIKE 'LIS.%" & Vec(1) & ".SELLIS' AND VALCFGPRE NOT LIKE '%|" & Vec(2) & "%'", "", "", False, False, "", "", False)
                                            For Each Dr_Con In Ds_Vi.Tables(0).Rows
                                                Dr_Con!VALCFGPRE = RTrim(Dr_Con!VALCFGPRE) & "|" & Vec(2)
                                                Graba("CFGPRE", Dr_Con, "S", "", False, "", "", "", "", "")
                                                Ds_Aux = Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & RTrim(Cadena(Dr_Con!USUCFGPRE)) & "' AND CLACFGPRE = '" & Mid(RTrim(Cadena(Dr_Con!CLACFGPRE)), 1, Len(RTrim(Cadena(Dr_Con!CLACFGPRE))) - 6) & "NSELIS'", "", "", False, False, "", "", False)
                                                For Each Dr_Sel In Ds_Aux.Tables(0).Rows
                                                    Dr_Sel!VALCFGPRE = RTrim(Dr_Sel!VALCFGPRE) & "|"
                                                    Graba("CFGPRE", Dr_Sel, "S", "", False, "", "", "", "", "")
                                                Next
                                                Ds_Aux = Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & RTrim(Cadena(Dr_Con!USUCFGPRE)) & "' AND CLACFGPRE = '" & Mid(RTrim(Cadena(Dr_Con!CLACFGPRE)), 1, Len(RTrim(Cadena(Dr_Con!CLACFGPRE))) - 6) & "TSELIS'", "", "", False, False, "", "", False)
                                                For Each Dr_Sel In Ds_Aux.Tables(0).Rows
                                                    Dr_Sel!VALCFGPRE = RTrim(Dr_Sel!VALCFGPRE) & "|0"
                                                    Graba("CFGPRE", Dr_Sel, "S", "", False, "", "", "", "", "")
                                                Next
                                            Next
                                        Case Else
                                            ' Any other text starting with (FUN- goes to a new
                                            ' FR_MANT form's Procesa_Funcion. (FUN-COMPROB-V8=)
                                            ' and (FUN-COMPROB-VI=) match no case by their first
                                            ' 15 characters, so they land here too, and their
                                            ' Version8 call below runs after Procesa_Funcion.
                                            If Mid(Dr_Ame!VALAME, 1, 5) = "(FUN-" Then
                                                Dim Fact As New FR_MANT
                                                Fact.Procesa_Funcion(Dr_Ame!VALAME)
                                            End If
                                    End Select
                                    If Dr_Ame!VALAME = "(FUN-COMPROB-V8=)" Then Version8.Comprobaciones_V8()
                                    If Dr_Ame!VALAME = "(FUN-COMPROB-VI=)" Then Version8.Views()
                                End If
                            End If
                        End If
                    End If
                    ' X takes the CODAME of every examined row, applied or not, so after the loop
                    ' it holds the code of the last examined row in table order.
                    X = Dr_Ame!CODAME
                End If
            Next
            ' The level advances only when that code is above the current level, which may have
            ' become 880 after the DES-FIJA restart.
            If X > Max_Ame Then Graba_Par("BRALETRO-AME", X, "")
            ' POR-ACUENT is created with value 0 for XTODOS when it is missing. This test uses the
            ' level read at entry (or 880), not X, so entering at 880 and saving 900 adds it only
            ' on the next call.
            If (Max_Ame >= 881 And Max_Ame < 2000) Then
                Ds_Aux = Sel("SELECT CODPAR FROM PAR WHERE CODPAR = 'POR-ACUENT'", "", "", False, False, "", "", False)
                If Ds_Aux.Tables(0).Rows.Count = 0 Then
                    Sql("INSERT INTO PAR ( USUPAR, CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS', 'POR-ACUENT','Mínimo para reserva de pedido ( en tanto por cien)','0')", "", False, True)
                End If
            End If

            ' Only configuration and SQL rows set Hay_Cambios. User names starting with TAREAS never get
            ' the restart message.
            If Hay_Cambios And Mid(Glo_Usu, 1, 6) <> "TAREAS" Then
                MsgBox("AVISO: Han sido modificados algunos parámetros de la aplicación. Salga y vuelva a entrar para que los cambios tengan efecto")
            End If

            ' A further call needs DsAME loaded again, since the loop reads its first table. When
            ' BRALETRO-ACT is N the dataset is left untouched.
            DsAME = Nothing
        End If

    End Sub
    '***** 18/02/2016 *****
    Private Sub Datos_Listado(ByVal CompruebaListados As Boolean, ByVal Usu As String, ByVal Nom As String, ByVal Des As String)
        Dim Ds_Lis As DataSet
        ' Descriptions are cut to 50 characters, and an empty one becomes Listado. If this user
        ' has no CFGLIS row for the name, a blank row with that description is inserted.
        ' Otherwise, with CompruebaListados set, only rows of that name with an empty description
        ' are filled, for any user. Without it, this user's row is overwritten as well.
        Des = Mid(Des, 1, 50)
        If Des = "" Then Des = "Listado"
        Ds_Lis = Sel("SELECT CONCFGLIS,COPCFGLIS,DESCFGLIS,IMPCFGLIS,MDECFGLIS,MINCFGLIS,MIZCFGLIS,MSUCFGLIS,NOMCFGLIS,ORICFGLIS,PAPCFGLIS,POICFGLIS,USUCFGLIS,VISCFGLIS,ORDCFGLIS FROM CFGLIS WHERE USUCFGLIS = '" & Usu & "' AND NOMCFGLIS = '" & Nom & "'", "", "", False, False, "", "", False)
        If Ds_Lis.Tables(0).Rows.Count = 0 Then
            Sql("INSERT INTO CFGLIS (USUCFGLIS, NOMCFGLIS, IMPCFGLIS, COPCFGLIS, POICFGLIS, DESCFGLIS, VISCFGLIS, ORDCFGLIS) VALUES ('" & Usu & "','" & Nom & "',' ',0,' ','" & Des & "',' ', 0)", "", False, True)
        Else
            If CompruebaListados Then
                Sql("UPDATE CFGLIS SET DESCFGLIS = '" & Des & "' WHERE ISNULL(DESCFGLIS,'') = '' AND NOMCFGLIS = '" & Nom & "'", "", False, True)
            Else
                Sql("UPDATE CFGLIS SET DESCFGLIS = '" & Des & "' WHERE (USUCFGLIS = '" & Usu & "' OR ISNULL(DESCFGLIS,'') = '') AND NOMCFGLIS = '" & Nom & "'", "", False, True)
            End If
        End If

    End Sub

End Module
