' Moves the database schema forward by one version per Version_* method, each adding, dropping or
' widening columns or creating tables. Every method follows the same sequence. It derives the next
' version from the shared MiVersion and stamps the VERSION table with an X-prefixed copy of the
' old version. It then shows progress on the Abriendo label, runs its DDL, and finally stores the
' new version in both MiVersion and VERSION. Each step reads MiVersion as the previous step left
' it, and later steps change columns that earlier steps create (FECDIEPLA, PSEDRR, DENVENDRR), so
' the methods only fit together when called in ascending order.
Imports System.Data.Odbc
Imports System.Net.Mail
Imports System.Management
Imports CrystalDecisions.Shared
Imports MimeKit
Imports MailKit.Net.Smtp
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports System.Drawing.Imaging

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds four columns to DRR and two to PAIANI, then widens DENVENDRR and DENVENFANI to 40
    ''' characters; Version_809_810 created both as VARCHAR(20), so this step depends on that one
    ''' having run.
    ''' </summary>
    Sub Version_815_816()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        ' Characters 3 to 5 of MiVersion give the step number and the first two are kept as a
        ' prefix; for example "01815" gives Val("815") + 1 = 816 and the new version "01816".
        ' Format pads to three digits, so 7 becomes "007", while 999 gives the four-digit "1000".
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        ' Before any schema change, the stored version is overwritten with the old version
        ' prefixed by X, so while the step runs VER matches no plain version string; only the
        ' UPDATE at the end of the method replaces it.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label text and wait cursor paint before the ALTER statements occupy
        ' the UI thread.
        Application.DoEvents()

        ' With Iniciando7 true, On Error Resume Next skips each failing statement, such as an ADD
        ' of a column that already exists, so the step still reaches the version update; with it
        ' false, the first error leaves the method with VER still holding the X-prefixed value.
        If Iniciando7 Then On Error Resume Next

        ' Each DDL text passes through Arregla_Sql before it is executed, while the VERSION
        ' updates are sent exactly as written.
        Sql(Arregla_Sql("ALTER TABLE DRR ADD LOTPRODRR VARCHAR(20)"))

        Sql(Arregla_Sql("ALTER TABLE DRR ADD FNADRR DATE"))

        Sql(Arregla_Sql("ALTER TABLE DRR ADD FSADRR DATE"))

        Sql(Arregla_Sql("ALTER TABLE DRR ADD PCRDRR INTEGER"))


        ' The DRR and PAIANI additions touch different columns, so their relative order does not
        ' affect the result.
        Sql(Arregla_Sql("ALTER TABLE PAIANI ADD ABRPAIANI CHAR(2)"))

        Sql(Arregla_Sql("ALTER TABLE PAIANI ADD ID2PAIANI VARCHAR(30)"))


        ' Se amplían campos
        Sql(Arregla_Sql("ALTER TABLE DRR ALTER COLUMN DENVENDRR VARCHAR(40)"))

        Sql(Arregla_Sql("ALTER TABLE FANI ALTER COLUMN DENVENFANI VARCHAR(40)"))


        '5- Actualizamos la versión
        MiVersion = VersionNueva
        ' MiVersion is updated in memory before the table, so the next Version_* method computes
        ' its step from this new value.
        Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds five columns to ARA, one integer and four VARCHAR(30), using the same version stamping
    ''' as the other steps.
    ''' </summary>
    Sub Version_814_815()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE ARA ADD PAIORIARA INTEGER"))

        Sql(Arregla_Sql("ALTER TABLE ARA ADD PUERTOARA VARCHAR(30)"))

        Sql(Arregla_Sql("ALTER TABLE ARA ADD ZONPESARA VARCHAR(30)"))

        Sql(Arregla_Sql("ALTER TABLE ARA ADD PRESENARA VARCHAR(30)"))

        Sql(Arregla_Sql("ALTER TABLE ARA ADD OBTENARA VARCHAR(30)"))


        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Adds four columns to CFA and creates the SECCFA and SUBCFA tables, each keyed on its
    ''' VARCHAR(10) code.
    ''' </summary>
    Sub Version_813_814()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer
        ' This local string hides the Sql member, which is why the method calls Datos.Sql
        ' explicitly throughout.
        Dim Sql As String

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql(Arregla_Sql("ALTER TABLE CFA ADD FECCARCFA DATE"))
        Datos.Sql(Arregla_Sql("ALTER TABLE CFA ADD OB1CFA MEMO"))
        Datos.Sql(Arregla_Sql("ALTER TABLE CFA ADD PR2CFA INTEGER"))
        Datos.Sql(Arregla_Sql("ALTER TABLE CFA ADD PAGTRACFA CHAR(1)"))

        Sql = "CREATE TABLE SECCFA ( CODSECCFA VARCHAR(10) NOT NULL , " & _
        " NOMSECCFA VARCHAR(40) ) "
        Datos.Sql(Arregla_Sql(Sql))
        ' SQL Server gets a clustered primary key constraint and any other engine gets a unique
        ' index of the same name, so either way only one row per CODSECCFA is allowed; the CREATE
        ' TABLE goes through Arregla_Sql but these engine-specific statements are sent as written.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [SECCFA] WITH NOCHECK ADD " & _
            "CONSTRAINT [I_SECCFA] PRIMARY KEY CLUSTERED ([CODSECCFA]) ON [PRIMARY]")
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_SECCFA] ON [SECCFA]([CODSECCFA])")
        End If

        Sql = "CREATE TABLE SUBCFA ( CODSUBCFA VARCHAR(10) NOT NULL , " & _
        " NOMSUBCFA VARCHAR(40) ) "
        Datos.Sql(Arregla_Sql(Sql))
        ' Same key choice as for SECCFA, applied to CODSUBCFA.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [SUBCFA] WITH NOCHECK ADD " & _
            "CONSTRAINT [I_SUBCFA] PRIMARY KEY CLUSTERED ([CODSUBCFA]) ON [PRIMARY]")
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_SUBCFA] ON [SUBCFA]([CODSUBCFA])")
        End If

        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Replaces FECDIEPLA, which Version_811_812 created as INTEGER, with a DATE NOT NULL column;
    ''' the drop must come first because both columns share the name, and values in the old column
    ''' are not carried into the new one.
    ''' </summary>
    Sub Version_812_813()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql(Arregla_Sql("ALTER TABLE DIEPLA DROP COLUMN FECDIEPLA"))
        ' On SQL Server the default fills the rows already in DIEPLA, as Version_824_825 does.
        If SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE DIEPLA ADD FECDIEPLA DATE NOT NULL DEFAULT '01/01/1900'"))
        Else
            ' Outside SQL Server the column is added with no default value.
            Datos.Sql(Arregla_Sql("ALTER TABLE DIEPLA ADD FECDIEPLA DATE NOT NULL"))
        End If


        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Creates DIEPLA with a three-part key of DIEDIEPLA, ORDDIEPLA and LINDIEPLA; its FECDIEPLA
    ''' column starts here as INTEGER and is replaced by a DATE column in Version_812_813.
    ''' </summary>
    Sub Version_811_812()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer
        Dim Sql As String

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Only OBSDIEPLA may be null; the three key columns, OPEDIEPLA and FECDIEPLA are all
        ' declared NOT NULL.
        Sql = "CREATE TABLE DIEPLA ( DIEDIEPLA INTEGER NOT NULL , " & _
        " ORDDIEPLA VARCHAR(10) NOT NULL ,  LINDIEPLA INTEGER NOT NULL , " & _
        " OPEDIEPLA INTEGER NOT NULL ,  FECDIEPLA INTEGER NOT NULL , " & _
        " OBSDIEPLA VARCHAR(100) ) "
        Datos.Sql(Arregla_Sql(Sql))
        ' Both branches key the same three columns in the same order, so a repeated (DIEDIEPLA,
        ' ORDDIEPLA, LINDIEPLA) triple is rejected on either engine.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [DIEPLA] WITH NOCHECK ADD " & _
            "CONSTRAINT [I_DIEPLA] PRIMARY KEY CLUSTERED ([DIEDIEPLA],[ORDDIEPLA]," & _
            "[LINDIEPLA]) ON [PRIMARY]")
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_DIEPLA] ON [DIEPLA]([DIEDIEPLA],[ORDDIEPLA]," & _
            "[LINDIEPLA])")
        End If

        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()


    End Sub


    ''' <summary>
    ''' Swaps the PSEDRR column added by Version_809_810 for a new PDEDRR column; nothing copies
    ''' PSEDRR values across before the drop.
    ''' </summary>
    Sub Version_810_811()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer
        Dim Sql As String

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE DRR DROP COLUMN PSEDRR "
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE DRR ADD PDEDRR INTEGER"
        Datos.Sql(Arregla_Sql(Sql))

        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds columns to DRR and FANI in three groups marked by the numeric comments; DENVENDRR and
    ''' DENVENFANI start at VARCHAR(20) and are widened by Version_815_816, and PSEDRR is dropped
    ''' again by Version_810_811.
    ''' </summary>
    Sub Version_809_810()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer
        Dim Sql As String

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        '0000058
        Sql = "ALTER TABLE DRR ADD DENVENDRR VARCHAR(20)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE FANI ADD DENVENFANI VARCHAR(20)"
        Datos.Sql(Arregla_Sql(Sql))
        '0000111
        Sql = "ALTER TABLE DRR ADD FPRDRR DATE"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE FANI ADD FPRFANI DATE"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE DRR ADD PNADRR INTEGER"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE DRR ADD PSADRR INTEGER"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE DRR ADD PSEDRR INTEGER"
        Datos.Sql(Arregla_Sql(Sql))
        '0000139
        Sql = "ALTER TABLE DRR ADD ET1DRR VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE DRR ADD ET2DRR VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE DRR ADD ET3DRR VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE DRR ADD ET4DRR VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE FANI ADD ET1FANI VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE FANI ADD ET2FANI VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE FANI ADD ET3FANI VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE FANI ADD ET4FANI VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql))

        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds DOCCAPCFA, TIPCAPCFA and NUMCAPCFA to CFA, with different null rules per engine.
    ''' </summary>
    Sub Version_808_809()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer
        Dim Sql As String

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' On SQL Server the columns are NOT NULL with defaults, so rows already in CFA receive ''
        ' in the two CHAR columns and 0 in NUMCAPCFA; on other engines the same columns are added
        ' nullable with no default.
        If SqlServer Then
            Sql = "ALTER TABLE CFA ADD DOCCAPCFA CHAR(3) NOT NULL " & _
            "DEFAULT ''"
            Datos.Sql(Arregla_Sql(Sql))
            Sql = "ALTER TABLE CFA ADD TIPCAPCFA CHAR(1) NOT NULL " & _
            "DEFAULT ''"
            Datos.Sql(Arregla_Sql(Sql))
            Sql = "ALTER TABLE CFA ADD NUMCAPCFA INT NOT NULL " & _
            "DEFAULT 0"
            Datos.Sql(Arregla_Sql(Sql))
        Else
            Sql = "ALTER TABLE CFA ADD DOCCAPCFA CHAR(3)"
            Datos.Sql(Arregla_Sql(Sql))
            Sql = "ALTER TABLE CFA ADD TIPCAPCFA CHAR(1)"
            Datos.Sql(Arregla_Sql(Sql))
            Sql = "ALTER TABLE CFA ADD NUMCAPCFA INT"
            Datos.Sql(Arregla_Sql(Sql))
        End If

        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the single integer column DIEDFC to DFC.
    ''' </summary>
    Sub Version_807_808()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer
        Dim Sql As String

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE DFC ADD DIEDFC INTEGER"
        Datos.Sql(Arregla_Sql(Sql))

        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds six one-character columns and one integer column to ARA; with Iniciando7 false, an
    ''' error on any ADD stops the step there, so the remaining columns are not added and VER stays
    ''' X-prefixed.
    ''' </summary>
    Sub Version_806_807()
        ' Actualizamos versión
        Dim VersionNueva As String
        Dim wVersion As Integer
        Dim Sql As String

        '1- Tomar el número de versión y sumarle uno
        wVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        VersionNueva = Mid$(MiVersion, 1, 2) & Format(wVersion, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VersionNueva & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE ARA ADD HIESUFARA CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE ARA ADD DESRECARA CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE ARA ADD ORGLEPARA CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE ARA ADD CONPARARA CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE ARA ADD ANAMERARA CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE ARA ADD CERHISARA CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql))
        Sql = "ALTER TABLE ARA ADD NUMPACARA INT"
        Datos.Sql(Arregla_Sql(Sql))

        '5- Actualizamos la versión
        MiVersion = VersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & VersionNueva & "'")
        Abriendo.Text = "Nueva versión " & VersionNueva & " actualizada"
        Application.DoEvents()

    End Sub
End Class
