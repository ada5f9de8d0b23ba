' Keeps per-user preference rows in the CFGPRE table, each keyed by user (USUCFGPRE) and key
' (CLACFGPRE) and holding a value (VALCFGPRE). Modifica_CfgPre is the central entry point: "PON"
' adds or updates a value and any other Pon_Qui removes one. When list columns are given, it
' maintains three parallel pipe-separated lists under Cla.SELLIS, Cla.NSELIS and Cla.TSELIS, where
' an entry's position in SELLIS chooses the position Sustituye_Campo writes in the other two.
' Añade_Lista repeats that for every user with a SELLIS row, and Modifica_TseLis_NseLis rewrites
' NSELIS and TSELIS entries by field name. Rows created here are first filled by
' Carga_Cfg_Fila_Standard from the form and control tables, and SonAcc_CfgPre decides whether a
' key's values accumulate or are replaced.
Option Explicit On
Imports System
Imports System.Data
Imports System.Drawing.Imaging
Imports MimeKit
Imports MailKit.Net.Imap
Imports MailKit.Net.Smtp
Imports MailKit
Imports MailKit.Search
Imports MailKit.Security
Imports MimeKit.Utils

Partial Module Comun_Publico

#Region "Acciones Cfgpre"


    ''' <summary>
    ''' Without list columns, the row for Usuario and Cla is created, appended to or replaced on
    ''' "PON"; otherwise Val is removed from it, or the row is deleted when Val is empty. With list
    ''' columns, only the three list rows for Cla are touched, and Val and Aos are not used.
    ''' </summary>
    Public Sub Modifica_CfgPre(ByVal Usuario As String, ByVal Cla As String, ByVal Val As String,
                            ByVal SelCampo As String, ByVal NseCampo As String, ByVal TseCampo As String, ByVal Pon_Qui As String, ByVal Aos As String)
        '----------------------------------------------------------------------------------------------------------------
        '+ añade clave val a cfgpre para usuario. En caso de ser cla una acción lo añade siempre, hay crea fila.
        '+ Si es del listado
        '   1. Si no par pon pone
        '   

        Dim Ds As DataSet
        Dim Fila As DataRow
        Dim Cla_Tse, Cla_Nse As String
        Dim Campos_Seli() As String
        ' n_Lis carries the position, counted from 1, of SelCampo in the SELLIS list into the
        ' NSELIS and TSELIS updates.
        Dim i, n_Lis As Integer


        If Nada(SelCampo, False) And Nada(NseCampo, False) And Nada(TseCampo, False) Then

            ' No es la configuración del listado
            Ds = Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Cla, "'", "''") & "'", "", "", False, False, "", "", False)

            ' When the row is missing and Pon_Qui is not "PON", nothing is written.
            If Ds.Tables(0).Rows.Count = 0 Then
                '+ No existe la fila
                If Pon_Qui = "PON" Then
                    '---------------------------------------------------------------------------------
                    Fila = Datos.New_row("CFGPRE") : Fila.Item("USUCFGPRE") = Usuario : Fila.Item("CLACFGPRE") = Cla : Fila.Item("VALCFGPRE") = ""
                    ' Action keys start from the standard value read by Carga_Cfg_Fila_Standard,
                    ' and Val is appended after it. Other keys start from "", so they end up
                    ' holding just Val.
                    If SonAcc_CfgPre(Cla) Then Carga_Cfg_Fila_Standard(Fila)
                    Fila.Item("VALCFGPRE") = Fila.Item("VALCFGPRE") & Val : Fila.Item("AOSCFGPRE") = Aos

                    ' QuitarNulos runs only on newly created rows, before their first save.
                    Version7.QuitarNulos(Fila, True, False, "")
                    Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")
                    Return
                Else
                    '- Es un Qui 

                End If
            Else
                '+ y modifico Existe la fila
                If Pon_Qui = "PON" Then
                    If SonAcc_CfgPre(Cla) Then
                        ' Action keys accumulate. RTrim drops trailing blanks so Val joins the
                        ' last character directly, e.g. "A1 " plus "B2" gives "A1B2". Other keys
                        ' have their value replaced outright.
                        Ds.Tables(0).Rows(0).Item("VALCFGPRE") = RTrim(Ds.Tables(0).Rows(0).Item("VALCFGPRE")) & Val
                    Else
                        Ds.Tables(0).Rows(0).Item("VALCFGPRE") = Val
                    End If

                    Ds.Tables(0).Rows(0).Item("AOSCFGPRE") = Aos
                    Datos.Graba("CFGPRE", Ds.Tables(0).Rows(0), "", "", False, "", "", "", "", "")
                    Return

                ElseIf Val = "" Then
                    '---------------------------------------------------------------------------------
                    Datos.Sql("DELETE FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Cla, "'", "''") & "'", "", False, True)
                Else
                    '+ Eliminamos un valor, normalmente un cod de estado
                    Ds.Tables(0).Rows(0).Item("VALCFGPRE") = Replace(Ds.Tables(0).Rows(0).Item("VALCFGPRE"), Val, "")

                    ' The Replace above strips every occurrence of Val as a plain substring, e.g.
                    ' "E1E2E1" minus "E1" leaves "E2". If nothing is left, the row is deleted
                    ' rather than saved. AOSCFGPRE is not updated on removal.
                    If Nada(Ds.Tables(0).Rows(0).Item("VALCFGPRE"), False) Then
                        Datos.Sql("DELETE FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Cla, "'", "''") & "'", "", False, True)
                        Return
                    End If

                    Datos.Graba("CFGPRE", Ds.Tables(0).Rows(0), "", "", False, "", "", "", "", "")
                End If
            End If


        Else
            ' Configuración del Listado. Lo que hay que cambiar entre Seli, Nse y Tse siempre ha de ir por parejas.
            ' Esto siempre es un PON ????

            '====== SELLIS ======
            '--------------------------------- 
            n_Lis = 0 : Fila = Nothing
            ' Cla_Tse first holds the SELLIS key and is reused for the TSELIS key further down.
            Cla_Tse = Cla & ".SELLIS"
            Ds = Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Cla_Tse, "'", "''") & "'", "", "", False, False, "", "", False)


            If Pon_Qui = "PON" Then

                If Ds.Tables(0).Rows.Count = 0 Then
                    '+ No existe la fila
                    If Pon_Qui = "PON" Then
                        '---------------------------------------------------------------------------------
                        Fila = Datos.New_row("CFGPRE") : Fila.Item("USUCFGPRE") = Usuario : Fila.Item("CLACFGPRE") = Cla_Tse
                        Fila.Item("VALCFGPRE") = ""
                        Carga_Cfg_Fila_Standard(Fila)
                        Version7.QuitarNulos(Fila, True, False, "")
                        Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")
                    End If

                Else
                    Fila = Ds.Tables(0).Rows(0)
                End If

                ' InStr tests for a substring, so SelCampo counts as present when it is part of
                ' any longer entry, e.g. "COD" inside "|CODCLI", and is then not appended.
                If InStr(Fila.Item("VALCFGPRE"), SelCampo) = 0 Then
                    ' Appending puts SelCampo last. Its position found below is then one past the
                    ' current NSELIS and TSELIS counts, so Sustituye_Campo appends there too and
                    ' the three lists stay aligned.
                    Fila.Item("VALCFGPRE") = Cadena(Fila.Item("VALCFGPRE")) & "|" & SelCampo
                    Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")
                End If


            ElseIf Ds.Tables(0).Rows.Count <> 0 Then
                Fila = Ds.Tables(0).Rows(0)
                If InStr(Fila.Item("VALCFGPRE"), SelCampo) > 0 Then
                    ' Every "|" & SelCampo occurrence is removed from the list.
                    Fila.Item("VALCFGPRE") = Replace(Cadena(Fila.Item("VALCFGPRE")), "|" & SelCampo, "")
                    Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")
                End If
            End If
            '---------------------------------------------------------------------------------
            If Fila Is Nothing Then Return
            ' Fila is Nothing only on a removal for a user without a SELLIS row. In that case the
            ' method returns before this point. If SelCampo is not found, n_Lis stays 0 (as after
            ' a removal), and Sustituye_Campo then returns NSELIS and TSELIS unchanged.
            Campos_Seli = Get_Campos(Quita_Parentesis(Fila.Item("VALCFGPRE")))
            For i = 1 To UBound(Campos_Seli)
                If Campos_Seli(i) = SelCampo Then
                    n_Lis = i : Exit For
                End If

            Next i

            '====== NSELIS ======
            '--------------------------------- 
            '----- Actualizamos l'ordre de les columnes
            Cla_Nse = Cla & ".NSELIS"

            Ds = Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Cla_Nse, "'", "''") & "'", "", "", False, False, "", "", False)


            If Pon_Qui = "PON" Then

                ' A missing NSELIS row is created with its standard value before NseCampo is
                ' placed in it.
                If Ds.Tables(0).Rows.Count = 0 Then
                    '+ No existe la fila
                    If Pon_Qui = "PON" Then
                        '---------------------------------------------------------------------------------
                        Fila = Datos.New_row("CFGPRE") : Fila.Item("USUCFGPRE") = Usuario : Fila.Item("CLACFGPRE") = Cla_Nse : Fila.Item("VALCFGPRE") = ""
                        Carga_Cfg_Fila_Standard(Fila)
                        Version7.QuitarNulos(Fila, True, False, "")
                        Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")
                    End If

                Else
                    Fila = Ds.Tables(0).Rows(0)
                End If

                ' Example: with "N1|N2" and n_Lis 3, the result is "N1|N2|X". With "(N1|N2)" it
                ' becomes "(N1|N2|X)". With n_Lis 2 it becomes "N1|X".
                Fila.Item("VALCFGPRE") = Sustituye_Campo(Cadena(Fila.Item("VALCFGPRE")), NseCampo, n_Lis)
                Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")


            ElseIf Ds.Tables(0).Rows.Count <> 0 Then
                ' On a removal, an existing NSELIS row is rewritten at position n_Lis, and a
                ' missing one is left absent.
                Fila = Ds.Tables(0).Rows(0)
                Fila.Item("VALCFGPRE") = Sustituye_Campo(Cadena(Fila.Item("VALCFGPRE")), NseCampo, n_Lis)
                Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")
            End If


            '====== TSELIS ======
            Cla_Tse = Cla & ".TSELIS"

            Ds = Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Cla_Tse, "'", "''") & "'", "", "", False, False, "", "", False)


            If Pon_Qui = "PON" Then

                ' TSELIS follows the same create-then-substitute steps as NSELIS, using TseCampo
                ' at the same position n_Lis.
                If Ds.Tables(0).Rows.Count = 0 Then
                    '+ No existe la fila
                    If Pon_Qui = "PON" Then
                        '---------------------------------------------------------------------------------
                        Fila = Datos.New_row("CFGPRE") : Fila.Item("USUCFGPRE") = Usuario : Fila.Item("CLACFGPRE") = Cla_Tse : Fila.Item("VALCFGPRE") = ""
                        Carga_Cfg_Fila_Standard(Fila)
                        Version7.QuitarNulos(Fila, True, False, "")
                        Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")

                    End If

                Else
                    Fila = Ds.Tables(0).Rows(0)
                End If
                Fila.Item("VALCFGPRE") = Sustituye_Campo(Cadena(Fila.Item("VALCFGPRE")), TseCampo, n_Lis)
                Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")
            ElseIf Ds.Tables(0).Rows.Count <> 0 Then
                Fila = Ds.Tables(0).Rows(0)
                Fila.Item("VALCFGPRE") = Sustituye_Campo(Cadena(Fila.Item("VALCFGPRE")), TseCampo, n_Lis)
                Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Users are picked by a LIKE prefix, so any key beginning with Lista &amp; ".SELLIS"
    ''' qualifies, and % or _ inside Lista act as wildcards. Users without such a row are not
    ''' touched.
    ''' </summary>
    Public Sub Añade_Lista(ByVal Lista As String, ByVal SelLis As String, ByVal NseLis As String, ByVal TseLis As String)
        '-------------------------------------------------------------------------------------------------------
        '+ Genera el cfgpre para cada usuario takbien

        Dim Ds As DataSet


        '+ obtiene usuarios sobre los que actualizar cfgpre
        Ds = Datos.Sel("SELECT DISTINCT USUCFGPRE FROM CFGPRE WHERE CLACFGPRE LIKE '" & Replace(Lista, "'", "''") & ".SELLIS%'", "", "", False, False, "", "", False)

        For Each Fila As DataRow In Ds.Tables(0).Rows
            ' Each user goes through the list-mode "PON" path: SelLis is appended to SELLIS if
            ' absent, and NseLis and TseLis are written at its position. Val and Aos are passed
            ' empty because list mode ignores them.
            Modifica_CfgPre(Fila.Item("USUCFGPRE"), Lista, "", SelLis, NseLis, TseLis, "PON", "")
        Next Fila

    End Sub

    ''' <summary>
    ''' The parameter Datos hides the module Datos inside this method, which is why every data call
    ''' here is written as Prinerex.Datos.
    ''' </summary>
    Public Sub Modifica_TseLis_NseLis(ByVal Usuario As String, ByVal Lista As String, ByVal Datos As String)
        '------------------------------------------------------------------------------------------------------------
        '+ Para eliminar una línea en estado pasado por la función via datos
        ' 1- Averiguamos si exsisten las líneas si no las creamos
        '
        ' 2- Cargamos campos de las lineas del usuario
        ' 3- Modificamos del campos
        ' 4- concatenamos campos 
        ' 5- actualizamos esrtado

        Dim Ds As DataSet
        Dim Fila As DataRow
        Dim Cfgpre_Cla As String = ""

        Dim Campos_Del_User() As String
        Dim Campos_Nse_User() As String
        Dim Campos_Tse_User() As String
        Dim Campos_Del() As String
        Dim Resul_Del As String
        Dim i, j As Integer


        ' Rows are created only when Datos is non-empty. With empty Datos, all three rows must
        ' already exist, because Rows(0) is read unconditionally below.
        If Not Nada(Datos, False) Then
            '----------------------------------------------------------
            '+ Asegura que existen dfatos en las lineas
            For i = 1 To 3
                '----------------------------------------------------------
                If i = 1 Then
                    Cfgpre_Cla = Lista & ".SELLIS"
                End If

                If i = 2 Then
                    Cfgpre_Cla = Lista & ".NSELIS"
                End If

                If i = 3 Then
                    Cfgpre_Cla = Lista & ".TSELIS"
                End If
                '+ No existe la fila
                Ds = Prinerex.Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Cfgpre_Cla, "'", "''") & "'", "", "", False, False, "", "", False)

                ' Missing rows start from the standard value of their key, the same way
                ' Modifica_CfgPre creates them.
                If Ds.Tables(0).Rows.Count = 0 Then
                    '---------------------------------------------------------------------------------
                    Fila = Prinerex.Datos.New_row("CFGPRE") : Fila.Item("USUCFGPRE") = Usuario : Fila.Item("CLACFGPRE") = Cfgpre_Cla
                    Fila.Item("VALCFGPRE") = ""
                    Carga_Cfg_Fila_Standard(Fila)
                    Version7.QuitarNulos(Fila, True, False, "")
                    Prinerex.Datos.Graba("CFGPRE", Fila, "", "", False, "", "", "", "", "")

                End If
            Next i
            '----------------------------------------------------------
        End If
        '++++++++++++++++++++ FIN !!!!!  Asegura que existen dfatos en las lineas ++++++++++++++++++++++++

        '----------------------------------------------------------
        '+ Carga arrays de líneas de usuario y elimina en estas últimas   
        Ds = Prinerex.Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Lista, "'", "''") & ".SELLIS'", "", "", False, False, "", "", False)
        ' SELLIS supplies the field names. The NSELIS and TSELIS arrays are indexed by the same
        ' positions, so each must have at least as many entries as SELLIS.
        Campos_Del_User = Get_Campos(Quita_Parentesis(Ds.Tables(0).Rows(0).Item("VALCFGPRE")))

        Ds = Prinerex.Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Lista, "'", "''") & ".NSELIS'", "", "", False, False, "", "", False)
        Campos_Nse_User = Get_Campos(Quita_Parentesis(Ds.Tables(0).Rows(0).Item("VALCFGPRE")))

        Ds = Prinerex.Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Lista, "'", "''") & ".TSELIS'", "", "", False, False, "", "", False)
        Campos_Tse_User = Get_Campos(Quita_Parentesis(Ds.Tables(0).Rows(0).Item("VALCFGPRE")))

        ' Datos is read as comma-separated triples from element 1: a field name, its new NSELIS
        ' entry and its new TSELIS entry. Its element count must therefore be a multiple of three.
        Campos_Del = Get_Campos_Coma(Datos)


        ' Example: with Datos "F2,N,T", SELLIS "F1|F2", NSELIS "a|b" and TSELIS "c|d", position 2
        ' matches. The lists become "a|N" and "c|T". A name that appears in SELLIS more than once
        ' updates every matching position.
        For i = 1 To UBound(Campos_Del) Step 3
            For j = 1 To UBound(Campos_Del_User)
                If Campos_Del(i) = Campos_Del_User(j) Then

                    Campos_Nse_User(j) = Campos_Del(i + 1)
                    Campos_Tse_User(j) = Campos_Del(i + 2)

                End If
            Next j
        Next i
        '----------------------------------------------------------

        Resul_Del = ""
        ' The lists are rebuilt from element 1 joined with "|". Any parentheses removed by
        ' Quita_Parentesis before splitting are not written back.
        For i = 1 To UBound(Campos_Nse_User)
            Resul_Del = Resul_Del & Campos_Nse_User(i) & "|"
        Next i
        ' The trailing "|" left by the join is cut off, e.g. "a|N|" becomes "a|N".
        Resul_Del = Mid(Resul_Del, 1, Len(Resul_Del) - 1)

        ' The NSELIS row is re-read rather than reused from the earlier Ds, and is saved with "S"
        ' as Graba's third argument, where the other saves here pass "".
        Fila = Prinerex.Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Lista, "'", "''") & ".NSELIS'", "", "", False, False, "", "", False).Tables(0).Rows(0)
        Fila.Item("VALCFGPRE") = Resul_Del : Prinerex.Datos.Graba("CFGPRE", Fila, "S", "", False, "", "", "", "", "")
        '----------------------------------------------------------

        Resul_Del = ""
        For i = 1 To UBound(Campos_Tse_User)
            Resul_Del = Resul_Del & Campos_Tse_User(i) & "|"
        Next i
        Resul_Del = Mid(Resul_Del, 1, Len(Resul_Del) - 1)

        ' The TSELIS row is re-read and saved the same way as NSELIS.
        Fila = Prinerex.Datos.Sel("SELECT * FROM CFGPRE WHERE USUCFGPRE = '" & Replace(Usuario, "'", "''") & "' AND CLACFGPRE = '" & Replace(Lista, "'", "''") & ".TSELIS'", "", "", False, False, "", "", False).Tables(0).Rows(0)
        Fila.Item("VALCFGPRE") = Resul_Del : Prinerex.Datos.Graba("CFGPRE", Fila, "S", "", False, "", "", "", "", "")

    End Sub
    ' ====================================================================================================================
    Public Function Sustituye_Campo(ByVal Campos As String, ByVal NuevoCampo As String, ByVal OrdenCampo As Integer) As String
        '======================================================================================================================
        Dim i, j As Integer
        ' Replaces entry number OrdenCampo (counted from 1) of the pipe-separated Campos with
        ' NuevoCampo, copying every other character, pipes included. When OrdenCampo is one past
        ' the last entry, NuevoCampo is appended. Any other value, 0 included, returns Campos
        ' unchanged. For an empty Campos and OrdenCampo 1, the result is just NuevoCampo.
        Dim Resul As String = ""


        ' i is the last character position read, and j is the number of the entry currently being
        ' copied.
        j = 1 : i = 0

        Do
            If j = OrdenCampo Then
                '------------------------
                Resul = Resul & NuevoCampo
                '------------------------
                i = i + 1
                ' The old entry's characters are skipped up to the next "|" or past the end. That
                ' pipe is copied (Mid returns "" past the end) and j advances, so the following
                ' entries are copied unchanged.
                While True
                    If Mid(Campos, i, 1) = "|" Or Len(Campos) < i Then
                        Resul = Resul & Mid(Campos, i, 1) : j = j + 1
                        Exit While
                    End If
                    i = i + 1
                End While
            Else
                '----------------------------------------
                i = i + 1
                ' Mid past the end returns "", so the final pass adds nothing.
                Resul = Resul & Mid(Campos, i, 1)
                If Mid(Campos, i, 1) = "|" Then j = j + 1

            End If
        Loop Until i > Len(Campos)

        ' At the end, j is the number of entries. Example: "A|B" with OrdenCampo 3 finishes with j
        ' = 2, so j + 1 matches and "|X" is added, giving "A|B|X". An empty Campos with OrdenCampo
        ' 2 gives "|X".
        If j + 1 = OrdenCampo Then

            If Mid(Resul, 1, 1) = "(" And Mid(Resul, Len(Resul), 1) = ")" Then
                Resul = Mid(Resul, 1, Len(Resul) - 1) & "|" & NuevoCampo & ")"
            Else
                Resul = Resul & "|" & NuevoCampo
            End If

        End If


        Return Resul
    End Function

    Public Function SonAcc_CfgPre(ByVal Clave As String) As Boolean
        Dim Campos() As String
        Dim CampoCla As String
        '-------------------------------------------------------------------------
        Campos = Get_Campos(Replace(Clave, ".", "|"))
        ' The key's dot-separated parts are turned into pipe-separated ones for Get_Campos, and
        ' only the last part is tested.
        CampoCla = Campos(UBound(Campos))

        ' Because InStr matches substrings of this comma list, a last part such as "ACLFRM"
        ' returns True, and so does a fragment like "FRM" or "O01".
        If InStr("ACLFRM,ATAFRM,ACVFRM,ABRFRM,ACIFRM,AIMFRM,AAGFRM,ADGFRM,AIAFRM,AFAFRM,AIBFRM," &
                 "AFMFRM,AFBFRM,AACFRM,ACATXT,ACETXT,ACMTXT,ACDTXT,EN4TXT,ACCBOT,ACCLIS,ADOLIS,AAGLIS,ACMLIS,AACLIS,AANLIS,O01CUA,O02CUA,O03CUA," &
                 "O04CUA,O05CUA,O06CUA,O07CUA,O08CUA,O09CUA,O10CUA", CampoCla) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub Carga_Cfg_Fila_Standard(ByVal Fila As DataRow)
        Dim Campos() As String
        Dim Rows() As DataRow
        '-------------------------------------------------------------------------
        On Error Resume Next

        ' Keys are read as type, form, then either a column (FRM) or a control name and column
        ' (other types). For example, a LIS key with ".SELLIS" added takes its default from the
        ' SELLIS column of the matching DsLIS row. Under On Error Resume Next, a failing step
        ' leaves VALCFGPRE as the caller set it ("" in every caller here).
        Campos = Get_Campos(Replace(Fila.Item("CLACFGPRE"), ".", "|"))

        ' Carga_Panta_Config runs for the form part when No_Cargada returns True, before the
        ' form's rows are looked up in the Ds tables.
        If No_Cargada(Campos(2)) Then
            Carga_Panta_Config(Campos(2), False)
        End If

        Select Case Trim(Campos(1))
            Case "FRM"

                ' For FRM keys, the third part names the column read from the form's row.
                Rows = DsFRM.Tables(0).Select("NOMFRM = '" & Campos(2) & "'")
                Fila.Item("VALCFGPRE") = Rows(0).Item(Trim(Campos(3)))

            Case "TXT"
                '------------------------------------------------------------------------------------------------------------------
                Rows = DsTXT.Tables(0).Select("FRMTXT = '" & Campos(2) & "' AND NOMTXT = '" & Campos(3) & "'")
                ' For control types, the filter uses the form and control name, and the fourth
                ' part names the column copied. A lookup with no match fails at Rows(0) and leaves
                ' the value unchanged.
                Fila.Item("VALCFGPRE") = Rows(0).Item(Trim(Campos(4)))
            Case "LBL"
                '------------------------------------------------------------------------------------------------------------------
                Rows = DsLBL.Tables(0).Select("FRMLBL = '" & Campos(2) & "' AND NOMLBL = '" & Campos(3) & "'")
                Fila.Item("VALCFGPRE") = Rows(0).Item(Trim(Campos(4)))

            Case "BOT"
                '------------------------------------------------------------------------------------------------------------------
                Rows = DsBOT.Tables(0).Select("FRMBOT = '" & Campos(2) & "' AND NOMBOT = '" & Campos(3) & "'")
                Fila.Item("VALCFGPRE") = Rows(0).Item(Trim(Campos(4)))

            Case "LIS"
                '------------------------------------------------------------------------------------------------------------------
                Rows = DsLIS.Tables(0).Select("FRMLIS = '" & Campos(2) & "' AND NOMLIS = '" & Campos(3) & "'")
                Fila.Item("VALCFGPRE") = Rows(0).Item(Trim(Campos(4)))

            Case "CUA"
                '------------------------------------------------------------------------------------------------------------------
                Rows = DsCUA.Tables(0).Select("FRMCUA = '" & Campos(2) & "' AND NOMCUA = '" & Campos(3) & "'")
                Fila.Item("VALCFGPRE") = Rows(0).Item(Trim(Campos(4)))

            Case "GRA"
                '------------------------------------------------------------------------------------------------------------------
                Rows = DsGRA.Tables(0).Select("FRMGRA = '" & Campos(2) & "' AND NOMGRA = '" & Campos(3) & "'")
                Fila.Item("VALCFGPRE") = Rows(0).Item(Trim(Campos(4)))

            ' Unlisted types keep the value the caller set.
            Case Else

        End Select
        ' Error handling is restored before returning, so later code in the caller is not run
        ' under Resume Next.
        On Error GoTo 0
    End Sub
#End Region

End Module
