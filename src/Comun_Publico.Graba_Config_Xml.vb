Imports System.Net.Mail
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms

Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports SigPlusNET

Imports System.Runtime.InteropServices

Partial Module Comun_Publico

#If False Then ' DUPLICADO SuperPass: la copia compilada está en Comun_Publico.vb:16 (ver README.md)
    Public Const SuperPass = "@#2233#@"
#End If

    ''' <summary>
    ''' Checks Glo_Usu against USU and, on a match, loads the user's name, group, admin flag, start
    ''' screen and till into globals. Outside development mode Glo_Pass is checked as well. Get_Par
    ''' reads Glo_Gru, so this has to run first for that user's group parameters to be picked up.
    ''' </summary>
    Private Function Usuario_Sql_Ok() As Boolean
        Dim Dt As DataSet

        ' The two debug flags are switched off during the lookups, and Avisa_Error is off for the
        ' same span. All three are restored before any of the exits below, including the End.
        Dim aux As Boolean
        aux = Depura_Fic
        Depura_Fic = False
        Dim aux2 As Boolean = Depura_Men
        Depura_Men = False

        Avisa_Error = False
        Dim Mi_Usu As String
        ' In development mode, unless Empresa("FALLA") is set, the user is matched by code alone
        ' with no password, and Cat_Prg becomes Cat_Total. Double quotes inside the values are
        ' doubled because the literals in the query are delimited with double quotes.
        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Not (Empresa("FALLA")) Then
            Cat_Prg = Cat_Total
            Mi_Usu = " CODUSU = """ & Replace(Glo_Usu, """", """""") & """"
            Dt = Datos.Sel("SELECT CODUSU,NOMUSU,INVUSU,GRUUSU,FRMUSU,CAJUSU,ADMUSU FROM USU WHERE " & Mi_Usu)
            ' When the narrow column list returns no table, the query is retried with every
            ' column. That result may not include all the columns named above, which is why each
            ' one is checked with Columns.IndexOf further down.
            If Dt.Tables.Count = 0 Then Dt = Datos.Sel("SELECT * FROM USU WHERE " & Mi_Usu)
        Else
            Mi_Usu = " CODUSU = """ & Replace(Glo_Usu, """", """""") & """ AND PASUSU = """ & Replace(Glo_Pass, """", """""") & """"
            Dt = Datos.Sel("SELECT CODUSU,NOMUSU,INVUSU,GRUUSU,FRMUSU,CAJUSU,ADMUSU FROM USU WHERE " & Mi_Usu)
            If Dt.Tables.Count = 0 Then Dt = Datos.Sel("SELECT * FROM USU WHERE " & Mi_Usu)
        End If
        ' For these two Empresa flags the result is first replaced by an empty table. Only a
        ' Glo_Usu found in the fixed list gets the real query, so any other user ends up with no
        ' rows and is rejected.
        If Empresa("SOFYSQL") Or Empresa("ALROTEC") Then
            Dt = Datos.Sel("SELECT * FROM USU WHERE 1=0")
            If Array.IndexOf({"USUARIO_A", "ADMIN", "USUARIO_B", "2", "3", "4", "6", "7", "TAREAS", "TAREASS", "USUARIO_C"}, Glo_Usu) <> -1 Then Dt = Datos.Sel("SELECT * FROM USU WHERE " & Mi_Usu)
        End If

        Avisa_Error = True
        Depura_Fic = aux
        Depura_Men = aux2

        ' No table at all means the query itself failed. The application ends at once, and the
        ' message is shown only in development mode.
        If Dt.Tables.Count = 0 Then
            If Glo_Desarrollo Or Glo_DesarrolloBraletro Then MsgBox("AVISO: CONEXIÓN INCORRECTA, PASSWORD EQUIVOCADO O EMPRESA INCORRECTA")
            End
        End If

        If Dt.Tables(0).Rows.Count = 0 Then
            ' With no matching row, the ADMIN/ADMIN pair seeds a default ADMIN user, but only when
            ' no ADMIN row exists at all. If ADMIN exists with another password, the result is
            ' False like any other failed login.
            If Glo_Usu = "ADMIN" And Glo_Pass = "ADMIN" Then    'si no hay ninguno grabo uno por defecto
                Dt = Datos.Sel("SELECT * FROM USU WHERE CODUSU = """ & Glo_Usu & """")
                If Dt.Tables(0).Rows.Count = 0 Then
                    Datos.Sql("INSERT INTO USU(CODUSU,PASUSU,NOMUSU,GRUUSU,FRMUSU,CAJUSU,INVUSU) VALUES ('ADMIN','ADMIN','ADMINISTRADOR DEL SISTEMA', '', '', 0, '')")
                    Return True
                End If
            End If
            Usuario_Sql_Ok = False
        Else
            Glo_NomUsu = Dt.Tables(0).Rows(0)("NOMUSU")
            Invidente = False
            If Dt.Tables(0).Columns.IndexOf("INVUSU") <> -1 Then
                If UCase(Cadena(Dt.Tables(0).Rows(0)("INVUSU"))) = "S" Then
                    Invidente = True
                    ' FRMUSU is read afterwards, so a non-empty start form there replaces this
                    ' one.
                    Pantalla_Inicial = "PRIN-INV"
                End If
            End If
            Glo_EsAdmin = False
            Glo_Gru = ""
            If Dt.Tables(0).Columns.IndexOf("GRUUSU") <> -1 Then
                Glo_Gru = UCase(Cadena(Dt.Tables(0).Rows(0)("GRUUSU")))
            End If
            If Dt.Tables(0).Columns.IndexOf("ADMUSU") <> -1 Then
                Glo_EsAdmin = "S" = UCase(Cadena(Dt.Tables(0).Rows(0)("ADMUSU")))
            End If
            ' In a single-line If the part after the colon is also conditional. The group default
            ' of "ADMIN" therefore applies only to the ADMIN user, and only when GRUUSU was empty.
            If Glo_Usu = "ADMIN" Then Glo_EsAdmin = True : If Glo_Gru = "" Then Glo_Gru = "ADMIN"

            If Dt.Tables(0).Columns.IndexOf("FRMUSU") <> -1 Then
                If Not (Nada(Dt.Tables(0).Rows(0)("FRMUSU"))) Then
                    Pantalla_Inicial = Cadena(Dt.Tables(0).Rows(0)("FRMUSU"))
                End If
            End If
            If Dt.Tables(0).Columns.IndexOf("CAJUSU") <> -1 Then
                If Not (Nada(Dt.Tables(0).Rows(0)("CAJUSU"), True)) Then
                    Glo_Caja = Dt.Tables(0).Rows(0)("CAJUSU")
                End If
            End If
            Return True
        End If
    End Function


    Public Sub Crea_Config()

        ' Runs only when Abrira_Config is set and CONFIG.TXT is missing, so an existing file is
        ' never overwritten. A CONFIG-STD.TXT template is copied when present; otherwise a minimal
        ' file is written.
        If Abrira_Config Then
            If Not (Existe_fic(WsofysPath & "\CONFIG.TXT")) Then
                If Not (Existe_fic(WsofysPath & "\CONFIG-STD.TXT")) Then
                    FileOpen(1, WsofysPath & "\CONFIG.TXT", OpenMode.Output)
                    PrintLine(1, "rem CONFIGURACION JALMERA 7")
                    ' Get_Par skips lines that begin with "-" and reads only lines containing
                    ' "(PAR)". Neither these lines nor the header line therefore yields a
                    ' parameter.
                    PrintLine(1, "-DEPURA-FIC")
                    PrintLine(1, "-DEPURA-MEN")
                    FileClose(1)
                Else
                    FileCopy(WsofysPath & "\CONFIG-STD.TXT", WsofysPath & "\CONFIG.TXT")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' On SQL Server the time comes from the server through Dato_Especial. Otherwise local time is
    ''' formatted as hours and two-digit minutes, and the colon becomes a comma; for example, 9:05
    ''' gives "9,05" before Valor.
    ''' </summary>
    Public Function Hora() As Double
        Dim Txt As String
        If SqlServer Then
            Hora = Valor(Dato_Especial("!HORA"))
            Exit Function
        End If
        Txt = TimeOfDay.ToString("H:mm")
        Txt = Replace(Txt, ":", ",")
        Hora = Valor(Txt)

    End Function

    Public Function MiHora() As Double
        ' Minutes are kept as hundredths, so 14:30 gives 14.3 rather than 14.5. Values still
        ' compare in time order, but the difference between two of them is not a count of real
        ' hours.
        Return Date.Now.Hour + Date.Now.Minute / 100

    End Function


    ''' <summary>
    ''' Exports form layout tables from CONFIG.MDB as XML files into a folder the user picks. Only
    ''' forms whose name contains WINC are taken, and for the control tables only rows whose CAR
    ''' column is 'S'.
    ''' </summary>
    Public Sub Graba_Config_Xml()
        Dim Txt_Destino As String
        Txt_Destino = "\\servidor.example\COMPARTIDO\SOFYSDAT\DATOS7\"
        Txt_Destino = InputBox("Indica destino de los xml", "Destino de los xml", Txt_Destino)
        ' An empty answer, which is also what Cancel returns, ends without writing anything. A
        ' trailing backslash is added so file names can be appended directly.
        If Txt_Destino = "" Then Exit Sub
        If Mid(Txt_Destino, Len(Txt_Destino), 1) <> "\" Then Txt_Destino = Txt_Destino & "\"

        Dim Tabla_Frm As DataSet = Datos.Sel_Mdb("SELECT * FROM FRM WHERE (NOMFRM LIKE '%WINC%') ", Config_Path + "\CONFIG.MDB")
        Dim Tabla_Txt As DataSet = Datos.Sel_Mdb("SELECT * FROM TXT WHERE (FRMTXT LIKE '%WINC%') AND CARTXT = 'S'", Config_Path + "\CONFIG.MDB")
        Dim Tabla_Lbl As DataSet = Datos.Sel_Mdb("SELECT * FROM LBL WHERE (FRMLBL LIKE '%WINC%') AND CARLBL = 'S'", Config_Path + "\CONFIG.MDB")
        Dim Tabla_Bot As DataSet = Datos.Sel_Mdb("SELECT * FROM BOT WHERE (FRMBOT LIKE '%WINC%') AND CARBOT = 'S'", Config_Path + "\CONFIG.MDB")
        Dim Tabla_Lis As DataSet = Datos.Sel_Mdb("SELECT * FROM LIS WHERE (FRMLIS LIKE '%WINC%') AND CARLIS = 'S'", Config_Path + "\CONFIG.MDB")
        Dim Tabla_Cua As DataSet = Datos.Sel_Mdb("SELECT * FROM CUA WHERE (FRMCUA LIKE '%WINC%') AND CARCUA = 'S'", Config_Path + "\CONFIG.MDB")
        Dim Tabla_Gra As DataSet = Datos.Sel_Mdb("SELECT * FROM GRA WHERE (FRMGRA LIKE '%WINC%') AND CARGRA = 'S'", Config_Path + "\CONFIG.MDB")
        Dim Tabla_Ame As DataSet = Datos.Sel_Mdb("SELECT * FROM AME ORDER BY CODAME", Config_Path + "\CONFIG.MDB")

        ' FRM, TXT, LBL and BOT are written by hand, one Table element per row, with upper-cased
        ' column names as tags and values passed through Quita_Pda_Esp. Empty values are left out
        ' except in the first row, which writes every column, so at least one row carries the
        ' whole column set.
        FileOpen(1, Txt_Destino & "FRM.XML", OpenMode.Output)
        PrintLine(1, "<?xml version=""1.0"" standalone=""yes""?>")
        PrintLine(1, "<NewDataSet>")
        Dim Mi_Fila As DataRow
        Dim Sc As Short
        Dim Txt As String
        Dim Graba As Boolean
        Dim Es_Primero As Boolean = True
        For Each Mi_Fila In Tabla_Frm.Tables(0).Rows
            PrintLine(1, "  <Table>")
            For Sc = 0 To Mi_Fila.Table.Columns.Count - 1
                Graba = True
                ' AVIFRM is dropped from every row except the first, because Es_Primero overrides
                ' this check.
                If UCase(Mi_Fila.Table.Columns(Sc).ColumnName) = "AVIFRM" Then Graba = False
                If Nada(Mi_Fila.Item(Sc)) Then Graba = False
                If Es_Primero Then Graba = True
                If Graba Then
                    Txt = Cadena(Mi_Fila.Item(Sc))
                    Txt = Quita_Pda_Esp(Txt)
                    PrintLine(1, Space(4) & "<" & UCase(Mi_Fila.Table.Columns(Sc).ColumnName) & ">" & Txt & "</" & UCase(Mi_Fila.Table.Columns(Sc).ColumnName) & ">")
                End If
            Next
            Es_Primero = False
            PrintLine(1, "  </Table>")
        Next
        PrintLine(1, "</NewDataSet>")
        FileClose(1)

        FileOpen(1, Txt_Destino & "TXT.XML", OpenMode.Output)
        PrintLine(1, "<?xml version=""1.0"" standalone=""yes""?>")
        PrintLine(1, "<NewDataSet>")
        Es_Primero = True
        For Each Mi_Fila In Tabla_Txt.Tables(0).Rows
            PrintLine(1, "  <Table>")
            For Sc = 0 To Mi_Fila.Table.Columns.Count - 1
                Graba = True
                If Nada(Mi_Fila.Item(Sc)) Then Graba = False
                If Es_Primero Then Graba = True
                If Graba Then
                    Txt = Cadena(Mi_Fila.Item(Sc))
                    Txt = Quita_Pda_Esp(Txt)
                    PrintLine(1, Space(4) & "<" & UCase(Mi_Fila.Table.Columns(Sc).ColumnName) & ">" & Txt & "</" & UCase(Mi_Fila.Table.Columns(Sc).ColumnName) & ">")
                End If
            Next
            Es_Primero = False
            PrintLine(1, "  </Table>")
        Next
        PrintLine(1, "</NewDataSet>")
        FileClose(1)

        FileOpen(1, Txt_Destino & "LBL.XML", OpenMode.Output)
        PrintLine(1, "<?xml version=""1.0"" standalone=""yes""?>")
        PrintLine(1, "<NewDataSet>")
        Es_Primero = True
        For Each Mi_Fila In Tabla_Lbl.Tables(0).Rows
            PrintLine(1, "  <Table>")
            For Sc = 0 To Mi_Fila.Table.Columns.Count - 1
                Graba = True
                If Nada(Mi_Fila.Item(Sc)) Then Graba = False
                If Es_Primero Then Graba = True
                If Graba Then

                    Txt = Cadena(Mi_Fila.Item(Sc))
                    Txt = Quita_Pda_Esp(Txt)
                    PrintLine(1, Space(4) & "<" & UCase(Mi_Fila.Table.Columns(Sc).ColumnName) & ">" & Txt & "</" & UCase(Mi_Fila.Table.Columns(Sc).ColumnName) & ">")
                End If
            Next
            Es_Primero = False
            PrintLine(1, "  </Table>")
        Next
        PrintLine(1, "</NewDataSet>")
        FileClose(1)

        FileOpen(1, Txt_Destino & "BOT.XML", OpenMode.Output)
        PrintLine(1, "<?xml version=""1.0"" standalone=""yes""?>")
        PrintLine(1, "<NewDataSet>")
        Es_Primero = True
        For Each Mi_Fila In Tabla_Bot.Tables(0).Rows
            PrintLine(1, "  <Table>")
            For Sc = 0 To Mi_Fila.Table.Columns.Count - 1
                Graba = True
                If Nada(Mi_Fila.Item(Sc)) Then Graba = False
                If Es_Primero Then Graba = True
                If Graba Then
                    Txt = Cadena(Mi_Fila.Item(Sc))
                    Txt = Quita_Pda_Esp(Txt)
                    PrintLine(1, Space(4) & "<" & UCase(Mi_Fila.Table.Columns(Sc).ColumnName) & ">" & Txt & "</" & UCase(Mi_Fila.Table.Columns(Sc).ColumnName) & ">")
                End If
            Next
            Es_Primero = False
            PrintLine(1, "  </Table>")
        Next
        PrintLine(1, "</NewDataSet>")
        FileClose(1)
        ' These three use DataSet.WriteXml. They get the library's own escaping and layout, and
        ' skip the first-row rule and the replacements made by Quita_Pda_Esp.
        Tabla_Lis.WriteXml(Txt_Destino & "LIS.XML")
        Tabla_Cua.WriteXml(Txt_Destino & "CUA.XML")
        Tabla_Gra.WriteXml(Txt_Destino & "GRA.XML")

    End Sub

    ''' <summary>
    ''' Prepares a value for the hand-written XML. Accented vowels lose their accents, º and ª
    ''' become plain letters, and the markup characters are escaped.
    ''' </summary>
    Private Function Quita_Pda_Esp(ByVal Txt As String) As String

        Txt = Replace(Txt, "á", "a")
        Txt = Replace(Txt, "é", "e")
        Txt = Replace(Txt, "í", "i")
        Txt = Replace(Txt, "ó", "o")
        Txt = Replace(Txt, "ú", "u")
        Txt = Replace(Txt, "Á", "A")
        Txt = Replace(Txt, "É", "E")
        Txt = Replace(Txt, "Í", "I")
        Txt = Replace(Txt, "Ó", "O")
        Txt = Replace(Txt, "Ú", "U")

        ' The ampersand is escaped before < and >, so the & in the new &lt; and &gt; entities is
        ' not escaped a second time.
        Txt = Replace(Txt, "&", "&amp;")
        Txt = Replace(Txt, "<", "&lt;")
        Txt = Replace(Txt, ">", "&gt;")
        Txt = Replace(Txt, "º", "o")
        Txt = Replace(Txt, "ª", "a")
        ' The ellipsis and Ñ/ñ are swapped for the multi-character sequences written here instead
        ' of being simplified like the vowels.
        Txt = Replace(Txt, "…", "â€¦")
        Txt = Replace(Txt, "Ñ", "Ã‘")
        Txt = Replace(Txt, "ñ", "Ã±")

        Return Txt
    End Function

End Module
