' Upgrades the database schema one version step per method, for steps 527 through 534, adding
' columns, tables or views and then advancing the stored version. Every step follows the same
' sequence. It derives the next version string from MiVersion and writes an X-prefixed copy of the
' current version to the VERSION table. It then shows progress through Depura and the Abriendo
' label, runs its DDL, and finally stores the new version both in MiVersion and in VERSION.
' Because each step derives its target from MiVersion and updates it at the end, callers must run
' the steps in ascending order so that MiVersion matches the step being applied. DDL goes through
' Sql, mostly after Arregla_Sql, with separate column definitions chosen by SqlServer.
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports MailKit.Security
Imports MailKit.Net.Smtp
Imports MimeKit

Partial Public Class FR_INICIO

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds four DECIMAL columns to DHO and, on SQL Server, rebuilds VI_CHO_DHO so that the view
    ''' exposes them.
    ''' </summary>
    Public Sub Version_533_534()
        Dim RR As String
        ' Characters 3 to 5 of MiVersion are read as a number and incremented. For a MiVersion of
        ' the form XX533, Mid gives 533, V becomes 534, and RR keeps the two-character prefix to
        ' give XX534. If those characters are not numeric, Val yields 0, so RR would end in 001.
        Dim V As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        RR = Mid(MiVersion, 1, 2) & Format(V, "000")
        ' Before any DDL, VER is set to the current version with an X in front. While the step
        ' runs, or if it stops before the last UPDATE, the table does not hold a plain version
        ' number.
        Dim SqlVer As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Msj As String
        Dim logico1 As Boolean = False
        Dim logico2 As Boolean = True
        Sql(SqlVer, "", logico1, logico2)
        Depura("Actualizando versión " & MiVersion & " a " & RR & "(" & Glo_Catalogo & ")", False)
        ' DoEvents lets the label repaint and the wait cursor show while the form's thread is busy
        ' with the DDL that follows.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & RR & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Resume Next is enabled only when Iniciando7 is true; from then on a failing statement,
        ' such as adding a column that already exists, is skipped. Otherwise an exception raised
        ' here leaves the procedure before the final UPDATE, so VER keeps the X-prefixed value.
        If Iniciando7 Then On Error Resume Next
        ' On SQL Server the new columns are NOT NULL with DEFAULT 0, which fills existing rows
        ' with 0. The other engine gets plain nullable DECIMAL columns with no default.
        If SqlServer Then
            Msj = "ALTER TABLE DHO ADD COSBMAQDHO DECIMAL NOT NULL DEFAULT 0"
            Dim sql1 As String = Arregla_Sql(Msj)
            Sql(sql1, "", False, True)
            Msj = "ALTER TABLE DHO ADD COSAMAQDHO DECIMAL NOT NULL DEFAULT 0"
            Dim sql2 As String = Arregla_Sql(Msj)
            Sql(sql2, "", False, True)
            Msj = "ALTER TABLE DHO ADD COSGMAQDHO DECIMAL NOT NULL DEFAULT 0"
            Dim sql3 As String = Arregla_Sql(Msj)
            Sql(sql3, "", False, True)
            Msj = "ALTER TABLE DHO ADD COSGOPEDHO DECIMAL NOT NULL DEFAULT 0"
            Dim sql4 As String = Arregla_Sql(Msj)
            Sql(sql4, "", False, True)
        Else
            Msj = "ALTER TABLE DHO ADD COSBMAQDHO DECIMAL"
            Dim sql1 As String = Arregla_Sql(Msj)
            Sql(sql1, "", False, True)
            Msj = "ALTER TABLE DHO ADD COSAMAQDHO DECIMAL"
            Dim sql2 As String = Arregla_Sql(Msj)
            Sql(sql2, "", False, True)
            Msj = "ALTER TABLE DHO ADD COSGMAQDHO DECIMAL"
            Dim sql3 As String = Arregla_Sql(Msj)
            Sql(sql3, "", False, True)
            Msj = "ALTER TABLE DHO ADD COSGOPEDHO DECIMAL"
            Dim sql4 As String = Arregla_Sql(Msj)
            Sql(sql4, "", False, True)
        End If

        ' In SQL Server, a view defined with SELECT * keeps the column list from when it was
        ' created. VI_CHO_DHO is therefore dropped and recreated to include the columns just added
        ' to DHO. The SYSOBJECTS check with type V skips the drop when the view does not exist
        ' yet.
        If SqlServer Then
            Dim WNV As String = "VI_CHO_DHO"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CHO INNER JOIN DHO ON CHO.NUMCHO = DHO.CHODHO ", "", False, True)
        End If
        ' MiVersion is set before the final UPDATE so the next step in the chain computes its
        ' target from RR; writing plain RR to VER replaces the X marker.
        MiVersion = RR
        Sql("UPDATE VERSION SET VER = '" & RR & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & RR & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds DOCCACDHO, TIPCACDHO and NUMCACDHO to DHO, then rebuilds VI_CHO_DHO in the same way as
    ''' Version_533_534.
    ''' </summary>
    Public Sub Version_532_533()
        Dim RR As String
        Dim V As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        RR = Mid(MiVersion, 1, 2) & Format(V, "000")
        Dim SqlVer As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Msj As String
        Dim logico1 As Boolean = False
        Dim logico2 As Boolean = True
        Sql(SqlVer, "", logico1, logico2)
        Depura("Actualizando versión " & MiVersion & " a " & RR & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & RR & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' On SQL Server the CHAR columns default to the empty string and the INT column to 0,
        ' filling existing rows. On the other engine all three are added nullable with no default.
        If SqlServer Then
            Msj = "ALTER TABLE DHO ADD DOCCACDHO CHAR(3) NOT NULL DEFAULT ''"
            Dim sql1 As String = Arregla_Sql(Msj)
            Sql(sql1, "", False, True)
            Msj = "ALTER TABLE DHO ADD TIPCACDHO CHAR(1) NOT NULL DEFAULT ''"
            Dim sql2 As String = Arregla_Sql(Msj)
            Sql(sql2, "", False, True)
            Msj = "ALTER TABLE DHO ADD NUMCACDHO INT NOT NULL DEFAULT 0"
            Dim sql3 As String = Arregla_Sql(Msj)
            Sql(sql3, "", False, True)
        Else
            Msj = "ALTER TABLE DHO ADD DOCCACDHO CHAR(3)"
            Dim sql1 As String = Arregla_Sql(Msj)
            Sql(sql1, "", False, True)
            Msj = "ALTER TABLE DHO ADD TIPCACDHO CHAR(1)"
            Dim sql2 As String = Arregla_Sql(Msj)
            Sql(sql2, "", False, True)
            Msj = "ALTER TABLE DHO ADD NUMCACDHO INT"
            Dim sql3 As String = Arregla_Sql(Msj)
            Sql(sql3, "", False, True)
        End If

        If SqlServer Then
            Dim WNV As String = "VI_CHO_DHO"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CHO INNER JOIN DHO ON CHO.NUMCHO = DHO.CHODHO ", "", False, True)
        End If
        MiVersion = RR
        Sql("UPDATE VERSION SET VER = '" & RR & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & RR & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Makes no column changes. On SQL Server it reruns Version8.Views so that the views are
    ''' regenerated.
    ''' </summary>
    Public Sub Version_531_532()
        Dim RR As String
        Dim V As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        RR = Mid(MiVersion, 1, 2) & Format(V, "000")
        Dim SqlVer As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim logico1 As Boolean = False
        Dim logico2 As Boolean = True
        Sql(SqlVer, "", logico1, logico2)
        Depura("Actualizando versión " & MiVersion & " a " & RR & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & RR & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            ' When Se_Sustituye_Tabla returns true for ART and Haz_Susti_Tablas is true,
            ' Version8.Views runs twice: once here and again unconditionally on the next call.
            If Se_Sustituye_Tabla("ART") Then
                If Haz_Susti_Tablas Then Version8.Views()
            End If
            Version8.Views()
        End If
        MiVersion = RR
        Sql("UPDATE VERSION SET VER = '" & RR & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & RR & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Drops CAREST and adds DIFPESART to ART plus a UNICAJ column to ART and to each of eight
    ''' detail tables. On SQL Server it then rebuilds the eight header-detail views.
    ''' </summary>
    Public Sub Version_530_531()
        Dim RR As String
        Dim V As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        RR = Mid(MiVersion, 1, 2) & Format(V, "000")
        Dim SqlVer As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Msj As String
        Dim logico1 As Boolean = False
        Dim logico2 As Boolean = True
        Sql(SqlVer, "", logico1, logico2)
        Depura("Actualizando versión " & MiVersion & " a " & RR & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & RR & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' This DROP runs on both engines and removes CAREST with all its rows, including rows
        ' written since Version_529_530 created it. If the table is absent, the statement fails,
        ' and the failure is skipped only when Iniciando7 enabled Resume Next.
        Msj = "DROP TABLE CAREST"
        Dim sql0 As String = Arregla_Sql(Msj)
        Sql(sql0, "", False, True)
        If SqlServer Then
            ' These SQL Server columns have DEFAULT but not NOT NULL. In SQL Server, existing rows
            ' therefore receive NULL, and only rows inserted later without a value get 1, or 0 for
            ' DIFPESART.
            Msj = "ALTER TABLE ART ADD UNICAJART DECIMAL DEFAULT 1"
            Dim sql1 As String = Arregla_Sql(Msj)
            Sql(sql1, "", False, True)
            Msj = "ALTER TABLE ART ADD DIFPESART DECIMAL DEFAULT 0"
            Dim sqlDif As String = Arregla_Sql(Msj)
            Sql(sqlDif, "", False, True)
            Msj = "ALTER TABLE DRC ADD UNICAJDRC DECIMAL DEFAULT 1"
            Dim sql2 As String = Arregla_Sql(Msj)
            Sql(sql2, "", False, True)
            Msj = "ALTER TABLE DPC ADD UNICAJDPC DECIMAL DEFAULT 1"
            Dim sql3 As String = Arregla_Sql(Msj)
            Sql(sql3, "", False, True)
            Msj = "ALTER TABLE DAC ADD UNICAJDAC DECIMAL DEFAULT 1"
            Dim sql4 As String = Arregla_Sql(Msj)
            Sql(sql4, "", False, True)
            Msj = "ALTER TABLE DFC ADD UNICAJDFC DECIMAL DEFAULT 1"
            Dim sql5 As String = Arregla_Sql(Msj)
            Sql(sql5, "", False, True)
            Msj = "ALTER TABLE DRP ADD UNICAJDRP DECIMAL DEFAULT 1"
            Dim sql6 As String = Arregla_Sql(Msj)
            Sql(sql6, "", False, True)
            Msj = "ALTER TABLE DPP ADD UNICAJDPP DECIMAL DEFAULT 1"
            Dim sql7 As String = Arregla_Sql(Msj)
            Sql(sql7, "", False, True)
            Msj = "ALTER TABLE DAP ADD UNICAJDAP DECIMAL DEFAULT 1"
            Dim sql8 As String = Arregla_Sql(Msj)
            Sql(sql8, "", False, True)
            Msj = "ALTER TABLE DFP ADD UNICAJDFP DECIMAL DEFAULT 1"
            Dim sql9 As String = Arregla_Sql(Msj)
            Sql(sql9, "", False, True)
        Else
            Msj = "ALTER TABLE ART ADD UNICAJART DECIMAL"
            Dim sql1 As String = Arregla_Sql(Msj)
            Sql(sql1, "", False, True)
            Msj = "ALTER TABLE ART ADD DIFPESART DECIMAL"
            Dim sqlDif As String = Arregla_Sql(Msj)
            Sql(sqlDif, "", False, True)
            Msj = "ALTER TABLE DRC ADD UNICAJDRC DECIMAL"
            Dim sql2 As String = Arregla_Sql(Msj)
            Sql(sql2, "", False, True)
            Msj = "ALTER TABLE DPC ADD UNICAJDPC DECIMAL"
            Dim sql3 As String = Arregla_Sql(Msj)
            Sql(sql3, "", False, True)
            Msj = "ALTER TABLE DAC ADD UNICAJDAC DECIMAL"
            Dim sql4 As String = Arregla_Sql(Msj)
            Sql(sql4, "", False, True)
            Msj = "ALTER TABLE DFC ADD UNICAJDFC DECIMAL"
            Dim sql5 As String = Arregla_Sql(Msj)
            Sql(sql5, "", False, True)
            Msj = "ALTER TABLE DRP ADD UNICAJDRP DECIMAL"
            Dim sql6 As String = Arregla_Sql(Msj)
            Sql(sql6, "", False, True)
            Msj = "ALTER TABLE DPP ADD UNICAJDPP DECIMAL"
            Dim sql7 As String = Arregla_Sql(Msj)
            Sql(sql7, "", False, True)
            Msj = "ALTER TABLE DAP ADD UNICAJDAP DECIMAL"
            Dim sql8 As String = Arregla_Sql(Msj)
            Sql(sql8, "", False, True)
            Msj = "ALTER TABLE DFP ADD UNICAJDFP DECIMAL"
            Dim sql9 As String = Arregla_Sql(Msj)
            Sql(sql9, "", False, True)
        End If

        ' Each view is dropped and recreated so that SELECT * picks up the new UNICAJ column.
        ' Headers join details on document, type and number, using the CDC detail column for CRC,
        ' CPC, CAC and CFC, and CDP for CRP, CPP, CAP and CFP.
        If SqlServer Then
            Dim WNV As String = "VI_CRC_DRC"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC ", "", False, True)
            WNV = "VI_CPC_DPC"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC ", "", False, True)
            WNV = "VI_CAC_DAC"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC ", "", False, True)
            WNV = "VI_CFC_DFC"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC ", "", False, True)
            WNV = "VI_CRP_DRP"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP ", "", False, True)
            WNV = "VI_CPP_DPP"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP ", "", False, True)
            WNV = "VI_CAP_DAP"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP ", "", False, True)
            WNV = "VI_CFP_DFP"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNV & "' AND TYPE = 'V') DROP VIEW " & WNV & " ", "", False, True)
            Sql("CREATE VIEW " & WNV & " AS SELECT * FROM CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP ", "", False, True)
        End If
        MiVersion = RR
        Sql("UPDATE VERSION SET VER = '" & RR & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & RR & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the CAREST table with a unique key on CODCAREST and, on SQL Server, may first drop
    ''' CARTRA.
    ''' </summary>
    Public Sub Version_529_530()
        Dim RR As String
        Dim V As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        RR = Mid(MiVersion, 1, 2) & Format(V, "000")
        Dim SqlVer As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Msj As String
        Dim logico1 As Boolean = False
        Dim logico2 As Boolean = True
        Sql(SqlVer, "", logico1, logico2)
        Depura("Actualizando versión " & MiVersion & " a " & RR & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & RR & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' CARTRA is dropped only on SQL Server and only when Empresa("CARGO") is false. And does
        ' not short-circuit, so Empresa is evaluated even when SqlServer is false. OBJECT_ID with
        ' type U limits the drop to an existing user table of that name.
        If SqlServer And Not Empresa("CARGO") Then
            Sql("IF OBJECT_ID('CARTRA','U') IS NOT NULL DROP TABLE CARTRA", "", False, True)
        End If
        ' The same CREATE TABLE text is used on both engines and passed through Arregla_Sql. Only
        ' the code, document, type and the two number columns are NOT NULL; state, date, hour and
        ' user may be empty.
        Msj = "CREATE TABLE CAREST ( " &
                "CODCAREST INT NOT NULL ,  " &
                "DOCCAREST CHAR(3) NOT NULL ,  " &
                "TIPCAREST CHAR(1) NOT NULL ,  " &
                "CDCCAREST INT NOT NULL ,  " &
                "NRCCAREST INT NOT NULL ,  " &
                "ESTCAREST CHAR(1) ,  " &
                "FECCAREST DATE ,  " &
                "HORCAREST DECIMAL ,  " &
                "USUCAREST CHAR(10) )  "
        Dim sql2 As String = Arregla_Sql(Msj)
        Sql(sql2, "", False, True)
        ' CODCAREST is made unique on both engines. SQL Server gets a clustered primary key added
        ' WITH NOCHECK, and the other engine gets a unique index. These two statements are sent to
        ' Sql without Arregla_Sql.
        If SqlServer Then
            Dim sql3 As String = "ALTER TABLE [CAREST] WITH NOCHECK ADD CONSTRAINT [I_CAREST] PRIMARY KEY CLUSTERED ([CODCAREST]) ON [PRIMARY]"
            Sql(sql3, "", False, True)
        Else
            Dim sql3 As String = "CREATE UNIQUE INDEX [I_CAREST] ON [CAREST]([CODCAREST])"
            Sql(sql3, "", False, True)
        End If

        MiVersion = RR
        Sql("UPDATE VERSION SET VER = '" & RR & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & RR & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Only advances the stored version by one. It has no schema changes but still sets the X
    ''' marker, shows progress and writes the new version.
    ''' </summary>
    Public Sub Version_528_529()
        Dim RR As String
        Dim V As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        RR = Mid(MiVersion, 1, 2) & Format(V, "000")
        Dim SqlVer As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim logico1 As Boolean = False
        Dim logico2 As Boolean = True
        Sql(SqlVer, "", logico1, logico2)
        Depura("Actualizando versión " & MiVersion & " a " & RR & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & RR & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        MiVersion = RR
        Sql("UPDATE VERSION SET VER = '" & RR & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & RR & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a VARCHAR(50) column to ETI and to FAUETI. The definition is the same for both engines,
    ''' so there is no SqlServer branch, and existing rows get NULL in the new columns.
    ''' </summary>
    Public Sub Version_527_528()
        Dim RR As String
        Dim V As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        RR = Mid(MiVersion, 1, 2) & Format(V, "000")
        Dim SqlVer As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Msj As String
        Dim logico1 As Boolean = False
        Dim logico2 As Boolean = True
        Sql(SqlVer, "", logico1, logico2)
        Depura("Actualizando versión " & MiVersion & " a " & RR & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & RR & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Msj = "ALTER TABLE ETI ADD PAIETI VARCHAR(50)"
        Dim sql1 As String = Arregla_Sql(Msj)
        Sql(sql1, "", False, True)
        Msj = "ALTER TABLE FAUETI ADD PAIFAUETI VARCHAR(50)"
        Dim sql2 As String = Arregla_Sql(Msj)
        Sql(sql2, "", False, True)
        MiVersion = RR
        Sql("UPDATE VERSION SET VER = '" & RR & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & RR & " actualizada"
        Application.DoEvents()
    End Sub

End Class
