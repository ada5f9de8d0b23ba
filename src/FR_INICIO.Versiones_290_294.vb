' Upgrade steps for database versions 290 through 294, one method per step, all on the startup
' form. Each method follows the same sequence: it computes the next version from the shared
' MiVersion, writes an 'X'-prefixed marker into VERSION, logs the step and shows progress in
' Abriendo, applies its schema or data changes, and then stores the new version in both MiVersion
' and VERSION. Each step reads MiVersion as the previous step left it, so calling them out of
' order would record a version number that does not match the changes applied. Iniciando7 decides
' whether a failing statement is skipped or stops the step.
Imports System.Data.SqlClient
Imports System.Management
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports Prinerex.Comun_Publico


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only advances the version number; between the marker write and the final update there are no
    ''' schema or data changes.
    ''' </summary>
    Public Sub Version_293_294()
        Dim MiProxVer As String
        Dim Pos As Integer
        ' Takes characters 3 to 5 of MiVersion as a number and adds one. For a value like "12293",
        ' Mid gives "293", Val gives 293, and Pos becomes 294. Val returns 0 for non-numeric text,
        ' which would give a next version ending in "001".
        Pos = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters and pads the number to three digits, so "12293" becomes
        ' "12294" and a Pos of 7 becomes "007". A Pos of 1000 would produce a six-character
        ' version.
        MiProxVer = (Mid(MiVersion, 1, 2) & Format(Pos, "000"))
        ' The old version is stored with an 'X' prefix before any change runs. If the step stops
        ' before the final update, VERSION is left holding this marker rather than either plain
        ' version.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & MiProxVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiProxVer & ". Espere..."
        ' The wait cursor and DoEvents let the progress label repaint before the potentially long
        ' statements below block the UI thread.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' With Iniciando7 set, every later failing statement in this method is skipped and
        ' execution continues to the version update. Without it, an error leaves the method with
        ' the 'X' marker still in VERSION.
        If Iniciando7 Then On Error Resume Next

        ' MiVersion is updated before VERSION so the in-memory value already matches when the next
        ' step in the chain computes its own target.
        MiVersion = MiProxVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiProxVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiProxVer & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_292_293()
        Dim MiProxVer As String
        Dim Pos As Integer
        Pos = Val(Mid(MiVersion, 3, 3)) + 1
        MiProxVer = (Mid(MiVersion, 1, 2) & Format(Pos, "000"))
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & MiProxVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiProxVer & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        '------------
        'CAMBIOS EN TABLA PREPARADOR
        '------------

        Datos.Sql("ALTER TABLE PRE ADD PrpPre_01 DECIMAL", "", False, True)
        ' Adds fourteen DECIMAL columns, PrpPre_01 to PrpPre_14, to PRE, one statement each. A
        ' repeated run would try to add columns that already exist; whether that stops the step
        ' depends on Iniciando7 and on how Datos.Sql reports the failure.
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_02 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_03 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_04 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_05 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_06 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_07 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_08 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_09 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_10 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_11 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_12 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_13 DECIMAL", "", False, True)
        Datos.Sql("ALTER TABLE PRE ADD PrpPre_14 DECIMAL", "", False, True)

        ' This bump runs even if some ALTER statements failed while errors were being skipped.
        MiVersion = MiProxVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiProxVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiProxVer & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_291_292()
        Dim MiProxVer As String
        Dim Pos As Integer
        Pos = Val(Mid(MiVersion, 3, 3)) + 1
        MiProxVer = (Mid(MiVersion, 1, 2) & Format(Pos, "000"))
        Dim UsuY As DataSet
        Dim rwUsu, rw As DataRow
        Dim RwCFG As DataSet
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & MiProxVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiProxVer & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Loads every user code except ADMIN. The loop below seeds per-user CFGPRE keys, so ADMIN
        ' receives none of them here.
        UsuY = Datos.Sel("SELECT CODUSU FROM USU WHERE CODUSU <> 'ADMIN'", "", "", False, False, "", "", False)
        ' With no users other than ADMIN, the loop body never runs and the method only advances
        ' the version.
        For Each rwUsu In UsuY.Tables(0).Rows
            ' Single quotes are doubled so the code can be embedded in the SQL literals below. The
            ' new rows take the raw rwUsu(0) value instead, because that value goes into a
            ' DataRow, not into query text.
            Dim CodUsu As String = Replace(rwUsu(0).ToString(), "'", "''")
            '-----------
            'Uso de texto para colorear resultados UPC oficina farmacia
            '-----------

            RwCFG = Datos.Sel("SELECT USUCFGPRE FROM CFGPRE WHERE USUCFGPRE = '" & CodUsu & "' AND CLACFGPRE = 'TXT.M-CRC.UPCDRC.VISTXT'", "", "", False, False, "", "", False)
            ' A row is inserted only when this user has no row for the key, so running the step
            ' twice does not create duplicates and never overwrites an existing value. New rows
            ' get "N".
            If RwCFG.Tables(0).Rows.Count = 0 Then
                rw = Datos.New_row("CFGPRE")
                rw("USUCFGPRE") = rwUsu(0)
                rw("CLACFGPRE") = "TXT.M-CRC.UPCDRC.VISTXT"
                rw("VALCFGPRE") = "N"
                ' Each new row goes through QuitarNulos before Graba writes it with mode "A"; the
                ' same order is repeated for every key below.
                Call Version7.QuitarNulos(rw, True, False, "")
                Call Datos.Graba("CFGPRE", rw, "A", "", False, "", "", "", "", "")
            End If

            ' The same check-then-insert is repeated for eight keys in total: a TXT and an LBL key
            ' for each of the CRC, CPC, CAC and CFC groups.
            RwCFG = Datos.Sel("SELECT USUCFGPRE FROM CFGPRE WHERE USUCFGPRE = '" & CodUsu & "' AND CLACFGPRE = 'LBL.M-CRC.UPCDRC.VISLBL'", "", "", False, False, "", "", False)
            If RwCFG.Tables(0).Rows.Count = 0 Then
                rw = Datos.New_row("CFGPRE")
                rw("USUCFGPRE") = rwUsu(0)
                rw("CLACFGPRE") = "LBL.M-CRC.UPCDRC.VISLBL"
                rw("VALCFGPRE") = "N"
                Call Version7.QuitarNulos(rw, True, False, "")
                Call Datos.Graba("CFGPRE", rw, "A", "", False, "", "", "", "", "")
            End If

            RwCFG = Datos.Sel("SELECT USUCFGPRE FROM CFGPRE WHERE USUCFGPRE = '" & CodUsu & "' AND CLACFGPRE = 'TXT.M-CPC.UPCDPC.VISTXT'", "", "", False, False, "", "", False)
            If RwCFG.Tables(0).Rows.Count = 0 Then
                rw = Datos.New_row("CFGPRE")
                rw("USUCFGPRE") = rwUsu(0)
                rw("CLACFGPRE") = "TXT.M-CPC.UPCDPC.VISTXT"
                rw("VALCFGPRE") = "N"
                Call Version7.QuitarNulos(rw, True, False, "")
                Call Datos.Graba("CFGPRE", rw, "A", "", False, "", "", "", "", "")
            End If

            RwCFG = Datos.Sel("SELECT USUCFGPRE FROM CFGPRE WHERE USUCFGPRE = '" & CodUsu & "' AND CLACFGPRE = 'LBL.M-CPC.UPCDPC.VISLBL'", "", "", False, False, "", "", False)
            If RwCFG.Tables(0).Rows.Count = 0 Then
                rw = Datos.New_row("CFGPRE")
                rw("USUCFGPRE") = rwUsu(0)
                rw("CLACFGPRE") = "LBL.M-CPC.UPCDPC.VISLBL"
                rw("VALCFGPRE") = "N"
                Call Version7.QuitarNulos(rw, True, False, "")
                Call Datos.Graba("CFGPRE", rw, "A", "", False, "", "", "", "", "")
            End If

            RwCFG = Datos.Sel("SELECT USUCFGPRE FROM CFGPRE WHERE USUCFGPRE = '" & CodUsu & "' AND CLACFGPRE = 'TXT.M-CAC.UPCDAC.VISTXT'", "", "", False, False, "", "", False)
            If RwCFG.Tables(0).Rows.Count = 0 Then
                rw = Datos.New_row("CFGPRE")
                rw("USUCFGPRE") = rwUsu(0)
                rw("CLACFGPRE") = "TXT.M-CAC.UPCDAC.VISTXT"
                rw("VALCFGPRE") = "N"
                Call Version7.QuitarNulos(rw, True, False, "")
                Call Datos.Graba("CFGPRE", rw, "A", "", False, "", "", "", "", "")
            End If

            RwCFG = Datos.Sel("SELECT USUCFGPRE FROM CFGPRE WHERE USUCFGPRE = '" & CodUsu & "' AND CLACFGPRE = 'LBL.M-CAC.UPCDAC.VISLBL'", "", "", False, False, "", "", False)
            If RwCFG.Tables(0).Rows.Count = 0 Then
                rw = Datos.New_row("CFGPRE")
                rw("USUCFGPRE") = rwUsu(0)
                rw("CLACFGPRE") = "LBL.M-CAC.UPCDAC.VISLBL"
                rw("VALCFGPRE") = "N"
                Call Version7.QuitarNulos(rw, True, False, "")
                Call Datos.Graba("CFGPRE", rw, "A", "", False, "", "", "", "", "")
            End If

            RwCFG = Datos.Sel("SELECT USUCFGPRE FROM CFGPRE WHERE USUCFGPRE = '" & CodUsu & "' AND CLACFGPRE = 'TXT.M-CFC.UPCDFC.VISTXT'", "", "", False, False, "", "", False)
            If RwCFG.Tables(0).Rows.Count = 0 Then
                rw = Datos.New_row("CFGPRE")
                rw("USUCFGPRE") = rwUsu(0)
                rw("CLACFGPRE") = "TXT.M-CFC.UPCDFC.VISTXT"
                rw("VALCFGPRE") = "N"
                Call Version7.QuitarNulos(rw, True, False, "")
                Call Datos.Graba("CFGPRE", rw, "A", "", False, "", "", "", "", "")
            End If

            RwCFG = Datos.Sel("SELECT USUCFGPRE FROM CFGPRE WHERE USUCFGPRE = '" & CodUsu & "' AND CLACFGPRE = 'LBL.M-CFC.UPCDFC.VISLBL'", "", "", False, False, "", "", False)
            If RwCFG.Tables(0).Rows.Count = 0 Then
                rw = Datos.New_row("CFGPRE")
                rw("USUCFGPRE") = rwUsu(0)
                rw("CLACFGPRE") = "LBL.M-CFC.UPCDFC.VISLBL"
                rw("VALCFGPRE") = "N"
                Call Version7.QuitarNulos(rw, True, False, "")
                Call Datos.Graba("CFGPRE", rw, "A", "", False, "", "", "", "", "")
            End If

        Next

        ' The version advances after the loop whether or not any CFGPRE rows were inserted.
        MiVersion = MiProxVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiProxVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiProxVer & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_290_291()
        Dim MiProxVer As String
        Dim Pos As Integer
        Pos = Val(Mid(MiVersion, 3, 3)) + 1
        MiProxVer = (Mid(MiVersion, 1, 2) & Format(Pos, "000"))
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & MiProxVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiProxVer & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Lot clearing only runs when the LOT parameter is not "S". Otherwise the method goes
        ' straight to the version update.
        If Par("LOT") <> "S" Then
            ' Lote nulo
            MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr _
                 & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")
            ' The MsgBox is modal, so nothing below runs until the user dismisses it. The SQL
            ' Server branch and the other branch clear the same ten detail tables but write
            ' different values.
            If SqlServer Then
                ' Each table's update trigger is disabled around its mass UPDATE and re-enabled
                ' immediately after, so TR_xxx_UPD does not fire for the cleared rows. The table
                ' order does not matter because each trio is independent.
                Datos.Sql(Arregla_Sql("ALTER TABLE DRC DISABLE TRIGGER TR_DRC_UPD"), "", False, True)
                ' The condition > '' limits the update to rows that currently hold a non-empty
                ' lot, which leaves empty values untouched.
                Datos.Sql(Arregla_Sql("UPDATE DRC SET LOTDRC = '' WHERE LOTDRC > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DRC ENABLE TRIGGER TR_DRC_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DPC DISABLE TRIGGER TR_DPC_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DPC SET LOTDPC = '' WHERE LOTDPC > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DPC ENABLE TRIGGER TR_DPC_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DAC DISABLE TRIGGER TR_DAC_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DAC SET LOTDAC = '' WHERE LOTDAC > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DAC ENABLE TRIGGER TR_DAC_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DFC DISABLE TRIGGER TR_DFC_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DFC SET LOTDFC = '' WHERE LOTDFC > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DFC ENABLE TRIGGER TR_DFC_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DRP DISABLE TRIGGER TR_DRP_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DRP SET LOTDRP = '' WHERE LOTDRP > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DRP ENABLE TRIGGER TR_DRP_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DPP DISABLE TRIGGER TR_DPP_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DPP SET LOTDPP = '' WHERE LOTDPP > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DPP ENABLE TRIGGER TR_DPP_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DAP DISABLE TRIGGER TR_DAP_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DAP SET LOTDAP = '' WHERE LOTDAP > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DAP ENABLE TRIGGER TR_DAP_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DFP DISABLE TRIGGER TR_DFP_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DFP SET LOTDFP = '' WHERE LOTDFP > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DFP ENABLE TRIGGER TR_DFP_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DF1 DISABLE TRIGGER TR_DF1_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DF1 SET LOTDF1 = '' WHERE LOTDF1 > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DF1 ENABLE TRIGGER TR_DF1_UPD"), "", False, True)

                Datos.Sql(Arregla_Sql("ALTER TABLE DF2 DISABLE TRIGGER TR_DF2_UPD"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DF2 SET LOTDF2 = '' WHERE LOTDF2 > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("ALTER TABLE DF2 ENABLE TRIGGER TR_DF2_UPD"), "", False, True)

                ' Reduce_Log_Mdf is called once, after all ten tables are cleared, and only in the
                ' SQL Server branch.
                Version7.Reduce_Log_Mdf(False)
            Else
                ' The non-SQL Server branch writes a single space instead of an empty string and
                ' does not disable any triggers. Every statement in this method still passes
                ' through Arregla_Sql first.
                Datos.Sql(Arregla_Sql("UPDATE DRC SET LOTDRC = ' ' WHERE LOTDRC > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DPC SET LOTDPC = ' ' WHERE LOTDPC > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DAC SET LOTDAC = ' ' WHERE LOTDAC > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DFC SET LOTDFC = ' ' WHERE LOTDFC > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DRP SET LOTDRP = ' ' WHERE LOTDRP > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DPP SET LOTDPP = ' ' WHERE LOTDPP > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DAP SET LOTDAP = ' ' WHERE LOTDAP > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DFP SET LOTDFP = ' ' WHERE LOTDFP > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DF1 SET LOTDF1 = ' ' WHERE LOTDF1 > ''"), "", False, True)
                Datos.Sql(Arregla_Sql("UPDATE DF2 SET LOTDF2 = ' ' WHERE LOTDF2 > ''"), "", False, True)
            End If
        End If

        ' The version advances whatever the LOT setting is, so this step is recorded as done even
        ' when no lot data was cleared.
        MiVersion = MiProxVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiProxVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiProxVer & " actualizada"
        Application.DoEvents()
    End Sub

End Class
