' Holds the step-by-step database schema upgrades of the startup form, each advancing the stored
' version by exactly one. Every step derives the next version from MiVersion and first writes the
' current version back to VERSION with an 'X' prefix. It then runs its DDL, usually split between
' a SQL Server branch and a plain branch for the other engine, and finally writes the new version
' and stores it in MiVersion. Because each step computes its target from MiVersion as the previous
' step left it, the steps must run in ascending order. Progress is logged through Depura and shown
' in Abriendo.
Imports System.Data.SqlClient
Imports System.Management

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds two decimal columns to ARA (unless that table is handled by replacement) and a PE1
    ''' column to each of the eight detail tables DRC through DFP.
    ''' </summary>
    Public Sub Version_402_403()
        Dim Nueva_Version As String

        ' Keeps the first two characters as a prefix and increments the three digits at positions
        ' 3 to 5; for example "01402" gives Mid "402", Numero 403 and Nueva_Version "01403". Val
        ' returns 0 for non-numeric text, and 999 would format as the four-digit "1000".
        Dim Numero As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' Until the final UPDATE runs, VER holds the 'X'-prefixed old version, so a step that
        ' stops partway leaves a value that matches no plain version number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Only during Iniciando7 are failing statements skipped, such as an ALTER whose column
        ' already exists. Otherwise the first error leaves the sub with VER still carrying the 'X'
        ' marker.
        If Iniciando7 Then
            On Error Resume Next
        End If

        'Inicio Modificación Global

        MsgBox(MiVersion & " ---> " & Nueva_Version & " *** AVISO *** Esta actualización puede tardar algunos minutos" & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo." & Chr(13) & Chr(13) & "                 *** Pulse intro para continuar ***")

        ' Starts True so the columns are added unless the replacement check below handles ARA.
        Dim HacerPorSiNoLoTiene As Boolean = True

        'Atención: Destruye datos
        If Haz_Susti_Tablas Then
            ' When Haz_Susti_Tablas is set and Se_Sustituye_Tabla returns True for ARA, the two
            ' ALTERs below are skipped.
            If Se_Sustituye_Tabla("ARA") Then
                HacerPorSiNoLoTiene = False
            End If
        End If

        If HacerPorSiNoLoTiene Then
            If SqlServer Then
                ' Only the SQL Server form declares DEFAULT 0; the other branch adds the same
                ' columns with no default.
                Call Sql(Arregla_Sql("ALTER TABLE ARA ADD PSCPARA DECIMAL DEFAULT 0"))
                Call Sql(Arregla_Sql("ALTER TABLE ARA ADD PSPPARA DECIMAL DEFAULT 0"))
            Else
                Call Sql(Arregla_Sql("ALTER TABLE ARA ADD PSCPARA DECIMAL"))
                Call Sql(Arregla_Sql("ALTER TABLE ARA ADD PSPPARA DECIMAL"))
            End If
        End If

        ' The same PE1 column goes onto every detail table, four with a CDC link and four with a
        ' CDP link in the views built by Version_401_402.
        If SqlServer Then
            Call Sql(Arregla_Sql("ALTER TABLE DRC ADD PE1DRC DECIMAL DEFAULT 0"))
            Call Sql(Arregla_Sql("ALTER TABLE DPC ADD PE1DPC DECIMAL DEFAULT 0"))
            Call Sql(Arregla_Sql("ALTER TABLE DAC ADD PE1DAC DECIMAL DEFAULT 0"))
            Call Sql(Arregla_Sql("ALTER TABLE DFC ADD PE1DFC DECIMAL DEFAULT 0"))
            Call Sql(Arregla_Sql("ALTER TABLE DRP ADD PE1DRP DECIMAL DEFAULT 0"))
            Call Sql(Arregla_Sql("ALTER TABLE DPP ADD PE1DPP DECIMAL DEFAULT 0"))
            Call Sql(Arregla_Sql("ALTER TABLE DAP ADD PE1DAP DECIMAL DEFAULT 0"))
            Call Sql(Arregla_Sql("ALTER TABLE DFP ADD PE1DFP DECIMAL DEFAULT 0"))
        Else
            Call Sql(Arregla_Sql("ALTER TABLE DRC ADD PE1DRC DECIMAL"))
            Call Sql(Arregla_Sql("ALTER TABLE DPC ADD PE1DPC DECIMAL"))
            Call Sql(Arregla_Sql("ALTER TABLE DAC ADD PE1DAC DECIMAL"))
            Call Sql(Arregla_Sql("ALTER TABLE DFC ADD PE1DFC DECIMAL"))
            Call Sql(Arregla_Sql("ALTER TABLE DRP ADD PE1DRP DECIMAL"))
            Call Sql(Arregla_Sql("ALTER TABLE DPP ADD PE1DPP DECIMAL"))
            Call Sql(Arregla_Sql("ALTER TABLE DAP ADD PE1DAP DECIMAL"))
            Call Sql(Arregla_Sql("ALTER TABLE DFP ADD PE1DFP DECIMAL"))
        End If

        'Final Modificación Global

        'Final Cambio de versión
        MiVersion = Nueva_Version
        ' Clearing the 'X' marker comes last, after MiVersion has been updated, so the next step
        ' in the chain reads the version this one produced.
        Call Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Corrects two misspelt words in CFGLIS descriptions and rebuilds the eight header-detail
    ''' views, on SQL Server only.
    ''' </summary>
    Public Sub Version_401_402()
        Dim Nueva_Version As String

        Dim Numero As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        'Inicio Modificación Global

        If SqlServer Then
            ' REPLACE on every row (WHERE 1=1) touches only descriptions containing the exact
            ' text, so running it again changes nothing. Unlike the ALTERs, these statements are
            ' not passed through Arregla_Sql.
            Call Sql("UPDATE CFGLIS SET DESCFGLIS = REPLACE(DESCFGLIS, 'REPARACIÓNES', 'REPARACIONES') WHERE 1=1")
            Call Sql("UPDATE CFGLIS SET DESCFGLIS = REPLACE(DESCFGLIS, 'M-QUINAS', 'MÁQUINAS') WHERE 1=1")

            '23-12-2022 Eliminar las vistas antiguas
            Dim Vista As String = "VI_CRC_DRC"
            ' CREATE VIEW fails if the view already exists, so each view is dropped first when
            ' SYSOBJECTS lists it with type 'V'. This keeps the rebuild repeatable.
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista & "' AND TYPE = 'V') DROP VIEW " & Vista & " ")
            ' Each view joins a header table to its detail table on document, type and number,
            ' with every column of both selected through SELECT *.
            Call Sql("CREATE VIEW " & Vista & " AS SELECT * FROM CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC ")
            Vista = "VI_CPC_DPC"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista & "' AND TYPE = 'V') DROP VIEW " & Vista & " ")
            Call Sql("CREATE VIEW " & Vista & " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC ")
            Vista = "VI_CAC_DAC"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista & "' AND TYPE = 'V') DROP VIEW " & Vista & " ")
            Call Sql("CREATE VIEW " & Vista & " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC ")
            Vista = "VI_CFC_DFC"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista & "' AND TYPE = 'V') DROP VIEW " & Vista & " ")
            Call Sql("CREATE VIEW " & Vista & " AS SELECT * FROM CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC ")

            ' The second group links header number to a CDP column (for example DRP.CDPDRP)
            ' instead of the CDC column used by the first four views.
            Vista = "VI_CRP_DRP"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista & "' AND TYPE = 'V') DROP VIEW " & Vista & " ")
            Call Sql("CREATE VIEW " & Vista & " AS SELECT * FROM CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP ")
            Vista = "VI_CPP_DPP"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista & "' AND TYPE = 'V') DROP VIEW " & Vista & " ")
            Call Sql("CREATE VIEW " & Vista & " AS SELECT * FROM CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP ")
            Vista = "VI_CAP_DAP"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista & "' AND TYPE = 'V') DROP VIEW " & Vista & " ")
            Call Sql("CREATE VIEW " & Vista & " AS SELECT * FROM CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP ")
            Vista = "VI_CFP_DFP"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista & "' AND TYPE = 'V') DROP VIEW " & Vista & " ")
            Call Sql("CREATE VIEW " & Vista & " AS SELECT * FROM CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP ")

        End If

        'Final Modificación Global

        'Final Cambio de versión
        MiVersion = Nueva_Version
        Call Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Widens NOMPAR in PAR to VARCHAR(150) on both engines; no engine-specific statements are
    ''' added.
    ''' </summary>
    Public Sub Version_400_401()
        Dim Nueva_Version As String

        Dim Numero As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        'Inicio Modificación Global

        'Ejemplo cambiar longitud campo

        'Atención: Destruye datos
        Call Sql(Arregla_Sql("ALTER TABLE PAR ALTER COLUMN NOMPAR VARCHAR(150)"))

        ' Both branches are empty, so this version differs from the previous one only by the
        ' column change above.
        If SqlServer Then
            'Aqui los de SqlServer
        Else
            'Aquí los de AS400
        End If

        'Final Modificación Global

        'Final Cambio de versión
        MiVersion = Nueva_Version
        Call Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a weight-like decimal column to DF1 and DF2.
    ''' </summary>
    Public Sub Version_399_400()
        Dim Nueva_Version As String

        Dim Numero As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        'Inicio Modificación Global

        If SqlServer Then
            ' Because the column is NOT NULL with DEFAULT 0, SQL Server fills existing rows with
            ' 0. The other branch adds a plain nullable column.
            Call Sql(Arregla_Sql("ALTER TABLE DF1 ADD PESDF1 DECIMAL NOT NULL DEFAULT 0"))
            Call Sql(Arregla_Sql("ALTER TABLE DF2 ADD PESDF2 DECIMAL NOT NULL DEFAULT 0"))
        Else
            Call Sql(Arregla_Sql("ALTER TABLE DF1 ADD PESDF1 DECIMAL"))
            Call Sql(Arregla_Sql("ALTER TABLE DF2 ADD PESDF2 DECIMAL"))
        End If

        'Final Modificación Global

        'Final Cambio de versión
        MiVersion = Nueva_Version
        Call Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Warns the user with a blocking message box and then adds the one-character KOUART column to
    ''' ART.
    ''' </summary>
    Public Sub Version_398_399()
        Dim Nueva_Version As String

        Dim Numero As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        'Inicio Modificación Global

        MsgBox(MiVersion & " ---> " & Nueva_Version & " *** AVISO *** Esta actualización puede tardar algunos minutos" & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo." & Chr(13) & Chr(13) & "                 *** Pulse intro para continuar ***")

        If SqlServer Then
            ' NOT NULL with DEFAULT 'U' gives every existing ART row the value 'U' on SQL Server.
            ' On the other engine the column is added without a default.
            Call Sql(Arregla_Sql("ALTER TABLE ART ADD KOUART CHAR(1) NOT NULL DEFAULT 'U'"))
        Else
            Call Sql(Arregla_Sql("ALTER TABLE ART ADD KOUART CHAR(1)"))
        End If
        'Final Modificación Global

        'Final Cambio de versión
        MiVersion = Nueva_Version
        Call Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Removes six insert, update and delete triggers on the CLI/PCL and PRO/PPL pairs, on SQL
    ''' Server only.
    ''' </summary>
    Public Sub Version_397_398()
        Dim Nueva_Version As String

        Dim Numero As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        'Inicio Modificación Global

        If SqlServer Then
            ' Each DROP runs only when SYSOBJECTS lists the trigger with type 'TR', so the step
            ' succeeds whether or not the triggers are present.
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_CLI_PCL_DEL' AND TYPE = 'TR') DROP TRIGGER TR_CLI_PCL_DEL ")
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_CLI_PCL_UPD' AND TYPE = 'TR') DROP TRIGGER TR_CLI_PCL_UPD ")
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_CLI_PCL_INS' AND TYPE = 'TR') DROP TRIGGER TR_CLI_PCL_INS ")
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PRO_PPL_DEL' AND TYPE = 'TR') DROP TRIGGER TR_PRO_PPL_DEL ")
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PRO_PPL_UPD' AND TYPE = 'TR') DROP TRIGGER TR_PRO_PPL_UPD ")
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PRO_PPL_INS' AND TYPE = 'TR') DROP TRIGGER TR_PRO_PPL_INS ")
        End If

        'Final Modificación Global

        'Final Cambio de versión
        MiVersion = Nueva_Version
        ' Writing the plain version here marks the step complete; the ordering rule is the same as
        ' in the later steps.
        Call Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

End Class
