' Upgrades the database schema one version at a time, one method per step, all sharing the form's
' MiVersion, Iniciando7 and Abriendo members. Each step derives the next version number from
' MiVersion. It then writes an X-prefixed mark into VERSION, shows progress, runs its DDL through
' Arregla_Sql and Sql, and finally stores the new number and updates MiVersion. Because every step
' computes its target from MiVersion rather than from its own name, the steps must be called one
' after another in ascending order. Some steps also depend on earlier ones: Version_56_57 alters
' the DPD table that Version_54_55 creates.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Drawing.Printing

Partial Public Class FR_INICIO

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the one-character column ETIART to ART and fills it for every existing row, with a
    ''' value that depends on Empresa("SUALFONT").
    ''' </summary>
    Public Sub Version_59_60()
        ' pasa de version 59 a version 60
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        ' The version is read as a two-character prefix followed by a three-digit number. For
        ' "AB059", Mid(MiVersion, 3, 3) gives "059", Val gives 59, and the new number is 60.
        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        ' The prefix is kept and the number is padded back to three digits, so "AB059" becomes
        ' "AB060". A number of 1000 or more would come out with four digits.
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        ' Marks VERSION with an X in front of the old version before any schema change. Only the
        ' final UPDATE of the step replaces this value, so a VER starting with X remains if the
        ' step stops before its end. There is no WHERE clause, so every row in VERSION is
        ' rewritten.
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        ' DoEvents below lets the form repaint this label and the wait cursor before the DDL
        ' statements block the UI thread.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' When Iniciando7 is set, any later error is ignored and execution moves on to the next
        ' statement. A rerun after an interrupted step, for example an ADD on a column that
        ' already exists, then still reaches the version update. Otherwise an error raised by Sql
        ' leaves the method before the new version is stored.
        If Iniciando7 Then
            On Error Resume Next
        End If



        ' actualizamos los datos
        ' **********************

        sSql = "ALTER TABLE ART ADD ETIART CHAR(1)"
        ' Column and table DDL goes through Arregla_Sql before execution. Every ALTER and CREATE
        ' TABLE in these steps keeps this pattern.
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        ' Sets ETIART on all rows, not only new ones: 'N' when Empresa("SUALFONT") is true,
        ' otherwise 'S'. It must come after the ALTER above, because the column does not exist
        ' before it.
        If Empresa("SUALFONT") Then sSql = "UPDATE ART SET ETIART = 'N'" Else sSql = "UPDATE ART SET ETIART = 'S'"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        ' MiVersion is changed in memory before being stored, so the next step called in sequence
        ' computes its number from the new value.
        MiVersion = MiVersionNueva
        ' Overwrites the X mark with the new version; this is the last database write of the step.
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the DCP table and a unique index over its first three columns; no existing table is
    ''' changed.
    ''' </summary>
    Public Sub Version_58_59()
        ' pasa de version 58 a version 59
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If



        ' actualizamos los datos
        ' **********************
        sSql = "CREATE TABLE DCP ( " &
              "ARTDCP CHAR(15), " &
              " CLIDCP DECIMAL, " &
              " DIEDCP DECIMAL, " &
              " NETDCP DECIMAL, " &
              " DT1DCP DECIMAL, " &
              " DT2DCP DECIMAL, " &
              " DT3DCP DECIMAL " &
              ")  "
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        ' The unique index rejects a second row with the same ARTDCP, CLIDCP and DIEDCP values.
        ' Like every CREATE INDEX in these steps, it is sent to Sql without Arregla_Sql.
        sSql = "CREATE UNIQUE INDEX [I_DCP] ON [DCP]([ARTDCP],[CLIDCP],[DIEDCP])"
        Sql(sSql)
        ' fin actualizacion datos
        ' ***********************

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Re-creates CFGLIS.IMPCFGLIS as CHAR(100).
    ''' </summary>
    Public Sub Version_57_58()
        ' pasa de version 57 a version 58
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' **********************

        sSql = "ALTER TABLE CFGLIS DROP COLUMN IMPCFGLIS"
        ' Dropping and adding back discards whatever IMPCFGLIS held, so after the ADD the column
        ' is empty in existing rows. The DROP has to come first, because adding a column whose
        ' name still exists fails.
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        sSql = "ALTER TABLE CFGLIS ADD IMPCFGLIS CHAR(100)"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds CANDPD and TOTDPD as DECIMAL columns to DPD. That table is created by Version_54_55, so
    ''' this step only works after that one has run.
    ''' </summary>
    Public Sub Version_56_57()
        ' pasa de version 56 a version 57
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' **********************

        sSql = "ALTER TABLE DPD ADD CANDPD DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        sSql = "ALTER TABLE DPD ADD TOTDPD DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds GARART to ART as DECIMAL; existing rows get no value for it.
    ''' </summary>
    Public Sub Version_55_56()
        ' pasa de version 55 a version 56
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' **********************
        sSql = "ALTER TABLE ART ADD GARART DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds ARTOPE to OPE, then creates the DPD table and its unique index.
    ''' </summary>
    Public Sub Version_54_55()
        ' pasa de version 54 a version 55
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' **********************
        sSql = "ALTER TABLE OPE ADD ARTOPE CHAR(15)"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        ' If DPD already exists and Iniciando7 is set, the failing CREATE is skipped and the index
        ' creation below is still attempted.
        sSql = "CREATE TABLE DPD ( " &
              "DOCDPD CHAR(3), " &
              " TIPDPD CHAR(1), " &
              " NUMDPD DECIMAL, " &
              " LINDPD DECIMAL, " &
              " OPEDPD DECIMAL, " &
              " ARTDPD CHAR(15), " &
              " IMPDPD DECIMAL " &
              ")  "
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        ' DPD rows are keyed by DOCDPD, TIPDPD, NUMDPD and LINDPD, so two rows with the same four
        ' values are rejected.
        sSql = "CREATE UNIQUE INDEX [I_DPD] ON [DPD]([DOCDPD],[TIPDPD],[NUMDPD],[LINDPD])"
        Sql(sSql)

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds TOICES to CES as DECIMAL.
    ''' </summary>
    Public Sub Version_53_54()
        ' pasa de version 53 a version 54
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' **********************

        sSql = "ALTER TABLE CES ADD TOICES DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Replaces the four CFGTAR columns HULCFGTAR, HFICFGTAR, HINCFGTAR and CADCFGTAR with DECIMAL
    ''' columns of the same names.
    ''' </summary>
    Public Sub Version_52_53()
        ' pasa de version 52 a version 53
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' *********************

        sSql = "ALTER TABLE CFGTAR DROP COLUMN HULCFGTAR"
        ' All four drops run before any add, so the values they held are discarded and every
        ' existing row ends up with the new columns empty. With Iniciando7 set, a drop of a column
        ' that is already gone is skipped.
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        sSql = "ALTER TABLE CFGTAR DROP COLUMN HFICFGTAR"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        sSql = "ALTER TABLE CFGTAR DROP COLUMN HINCFGTAR"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        sSql = "ALTER TABLE CFGTAR DROP COLUMN CADCFGTAR"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        ' Each add reuses a dropped name, so it fails unless the matching drop above succeeded.
        sSql = "ALTER TABLE CFGTAR ADD HULCFGTAR DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        sSql = "ALTER TABLE CFGTAR ADD HFICFGTAR DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        sSql = "ALTER TABLE CFGTAR ADD HINCFGTAR DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        sSql = "ALTER TABLE CFGTAR ADD CADCFGTAR DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates three non-unique indexes, only when SqlServer is true. On other engines nothing
    ''' changes, but the version still advances.
    ''' </summary>
    Public Sub Version_51_52()
        ' pasa de version 51 a version 52
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' *********************
        If SqlServer Then
            ' Plain CREATE INDEX, so duplicate EANART, CO1ART and SREPRM values stay allowed.
            sSql = "CREATE INDEX [I_ART_EAN] ON [ART]([EANART])"
            Sql(sSql)
            sSql = "CREATE INDEX [I_ART_CO1] ON [ART]([CO1ART])"
            Sql(sSql)
            sSql = "CREATE INDEX [I_PRM_SRE] ON [PRM]([SREPRM])"
            Sql(sSql)
        End If

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds CODCTR to CTR, empties the table and makes CODCTR unique.
    ''' </summary>
    Public Sub Version_50_51()
        ' pasa de version 50 a version 51
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' *********************
        sSql = "ALTER TABLE CTR ADD CODCTR DECIMAL"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)
        ' Every CTR row is deleted before the unique index is built. After the ADD, all existing
        ' rows have CODCTR empty, and SQL Server treats NULLs as equal for a unique index. With
        ' more than one such row, the CREATE below would fail.
        sSql = "DELETE FROM CTR"
        Sql(sSql)
        sSql = "CREATE UNIQUE INDEX [I_CTR] ON [CTR]([CODCTR])"
        Sql(sSql)

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the one-character column ROCENV to ENV.
    ''' </summary>
    Public Sub Version_49_50()
        ' pasa de version 49 a version 50
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' *********************
        sSql = "ALTER TABLE ENV ADD ROCENV CHAR(1)"
        sSql = Arregla_Sql(sSql)
        Sql(sSql)

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates AFCR and its unique index only when Empresa("CALAB") is true; the stored version
    ''' advances either way.
    ''' </summary>
    Public Sub Version_48_49()
        ' pasa de version 48 a version 49
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' *********************

        If Empresa("CALAB") Then
            sSql = "CREATE TABLE AFCR ( " &
                  "DOCAFCR CHAR(3), " &
                  " TIPAFCR CHAR(1), " &
                  " NUMAFCR DECIMAL, " &
                  " RZSAFCR CHAR(35), " &
                  " CIFAFCR CHAR(15), " &
                  " DIRAFCR CHAR(35), " &
                  " POBAFCR CHAR(35), " &
                  " PROAFCR CHAR(12), " &
                  " CPOAFCR CHAR(5), " &
                  " TELAFCR CHAR(12), " &
                  " TEXAFCR CHAR(12) " &
                  ")  "
            sSql = Arregla_Sql(sSql)
            Sql(sSql)
            ' Unique over DOCAFCR, TIPAFCR and NUMAFCR, so each such combination has at most one
            ' AFCR row.
            sSql = "CREATE UNIQUE INDEX [I_AFCR] ON [AFCR]([DOCAFCR],[TIPAFCR],[NUMAFCR])"
            Sql(sSql)
        End If

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Rebuilds the RE1 unique index over six columns, only when SqlServer is true.
    ''' </summary>
    Public Sub Version_47_48()
        ' pasa de version 47 a version 48
        ' ********************************************
        Dim MiVersionNueva As String
        Dim Nuevo_Numero As Integer
        Dim sSql As String


        Nuevo_Numero = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Nuevo_Numero, "000")

        ' Grabamos la marca de entrada X***
        sSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(sSql)
        ' ********************************************

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' actualizamos los datos
        ' *********************
        If SqlServer Then
            ' Error skipping is turned on here whatever Iniciando7 holds, so a missing I_RE1 does
            ' not stop the CREATE that follows the DROP.
            On Error Resume Next
            ' Uses SQL Server's table.index form of DROP INDEX. The old index has to go before one
            ' with the same name can be created.
            sSql = "DROP INDEX RE1.[I_RE1]"
            Sql(sSql)
            ' The new key spans BDERE1, NRERE1, DOCRE1, TIPRE1, CDCRE1 and NRCRE1. Creation fails
            ' if existing RE1 rows repeat that combination, and that error is skipped.
            sSql = "CREATE UNIQUE INDEX [I_RE1] ON [RE1]([BDERE1],[NRERE1],[DOCRE1],[TIPRE1],[CDCRE1],[NRCRE1])"
            Sql(sSql)
            ' Turns error handling off again, including any On Error Resume Next set earlier
            ' because of Iniciando7, so an error in the final version update is raised.
            On Error GoTo 0
        End If

        MiVersion = MiVersionNueva
        sSql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(sSql)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub
End Class
