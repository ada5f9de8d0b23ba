' Upgrades the database schema in single version steps, each sub making one set of table and
' column changes. The sub names pair each step with a source and target number, but the code only
' increments whatever the shared MiVersion field holds. Each step marks VERSION.VER with an
' X-prefixed copy of the current version, then runs its DDL through Sql, most of it wrapped in
' Arregla_Sql. It then stores the new version in both MiVersion and VER. Because the target is
' computed rather than fixed, each sub must be called only while MiVersion holds its source
' version, in ascending order. Progress is shown in Abriendo and logged through Depura.
Imports Prinerex.Comun_Publico
Imports Prinerex.Datos

Imports System.Data.SqlClient
Imports Microsoft.Reporting.WinForms
Imports System.Security
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Management


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Empties POR and adds four columns to it. Like every step here it reads and rewrites
    ''' MiVersion, so calling it twice advances the version twice and repeats its DDL.
    ''' </summary>
    Sub Version_891_892()
        'INSERTAR
        Dim MiNewVer As String
        ' The numeric part is characters 3 to 5 of MiVersion, turned into a number by Val; for
        ' example "01891" gives 891, so EsteElNum is 892. If that slice is not numeric, Val
        ' returns 0 and the step yields 001.
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        ' Rebuilds the version from the first two characters and the incremented number padded to
        ' three digits, so "01891" becomes "01892". From 999 the result is 1000, so the string
        ' grows to six characters.
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        ' VER is set to X plus the current version before any schema change and keeps that value
        ' until the final UPDATE, so a step that stops partway leaves the X-prefixed value in the
        ' table.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        ' Logs source version, target version and the Glo_Catalogo value.
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the status text and wait cursor before the blocking DDL
        ' starts.
        Application.DoEvents()
        ' Errors in the following statements are skipped only when Iniciando7 is True. Then a
        ' failing ALTER, such as one adding a column that already exists, is passed over and the
        ' version is still advanced. When Iniciando7 is False, an error raised here leaves the sub
        ' before VER loses its X marker.
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        'TABLA CREADA
        'CAMPO AÑADIDO
        Sql(Arregla_Sql("DELETE FROM POR WHERE 1=1"))
        ' The DELETE just above removes every POR row before these columns are added, so POR is
        ' empty after this step. CODARTPOR is NOT NULL with an empty-string default, so later
        ' inserts that omit it get ''.
        Sql(Arregla_Sql("ALTER TABLE POR ADD CODARTPOR VARCHAR(15) NOT NULL DEFAULT ''"))   'create table, alter table...
        Sql(Arregla_Sql("ALTER TABLE POR ADD DESARTPOR VARCHAR(65)"))   'create table, alter table...
        Sql(Arregla_Sql("ALTER TABLE POR ADD ARTSPOR VARCHAR(300)"))   'create table, alter table...
        Sql(Arregla_Sql("ALTER TABLE POR ADD CADAPOR DECIMAL"))   'create table, alter table...
        'TABLA NO MODIFICADA
        'TABLA ELIMINADA
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        ' MiVersion is already the new value, which the next step reads. This UPDATE replaces the
        ' X-prefixed marker with the plain new version, closing the step.
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds ALMDES to DES. The body repeats the sequence of Version_891_892; only the DDL between
    ''' the error switch and the final version update differs.
    ''' </summary>
    Sub Version_890_891()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        'TABLA CREADA
        'CAMPO AÑADIDO
        Sql(Arregla_Sql("ALTER TABLE DES ADD ALMDES INTEGER "))
        'TABLA NO MODIFICADA
        'TABLA ELIMINADA
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds two DATE columns to CLMODE.
    ''' </summary>
    Sub Version_889_890()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        'TABLA CREADA
        'CAMPO AÑADIDO
        Sql(Arregla_Sql("ALTER TABLE CLMODE ADD FEICLMODE DATE"))
        ' No default is given for FEICLMODE or FEFCLMODE, so existing CLMODE rows hold NULL in
        ' both until they are filled.
        Sql(Arregla_Sql("ALTER TABLE CLMODE ADD FEFCLMODE DATE"))
        'TABLA NO MODIFICADA
        'TABLA ELIMINADA
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds three DECIMAL columns to DRR.
    ''' </summary>
    Sub Version_888_889()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        'TABLA CREADA
        'CAMPO AÑADIDO
        Sql(Arregla_Sql("ALTER TABLE DRR ADD DIXDRR DECIMAL"))
        ' With no default, existing DRR rows get NULL in DIXDRR, DIYDRR and DIZDRR.
        Sql(Arregla_Sql("ALTER TABLE DRR ADD DIYDRR DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DRR ADD DIZDRR DECIMAL"))
        'TABLA NO MODIFICADA
        'TABLA ELIMINADA
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Changes DECCAS in CAS to CHAR(6). CHAR pads stored values with trailing spaces up to the
    ''' declared length.
    ''' </summary>
    Sub Version_887_888()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        Sql(Arregla_Sql("ALTER TABLE CAS ALTER COLUMN DECCAS CHAR(6)"))
        'create table, alter table...
        'TABLA NO MODIFICADA
        'TABLA CREADA
        'TABLA ELIMINADA
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets DECCAS in CAS to CHAR(5). The following step changes the same column to CHAR(6), so
    ''' running both in order leaves it at CHAR(6).
    ''' </summary>
    Sub Version_886_887()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        Sql(Arregla_Sql("ALTER TABLE CAS ALTER COLUMN DECCAS CHAR(5)"))
        'create table, alter table...
        'TABLA NO MODIFICADA
        'TABLA CREADA
        'TABLA ELIMINADA
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Reshapes ARC: twelve columns are dropped one statement at a time, then OBSARC is added back
    ''' as TEXT.
    ''' </summary>
    Sub Version_885_886()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        'TABLA CREADA
        'CAMPO AÑADIDO
        'TABLA NO MODIFICADA
        'TABLA ELIMINADA
        'CAMPO ELIMINADO
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN DOCARC")) 'drop column o create 
        ' OBSARC is among the dropped columns and is re-created only after all the drops, as a new
        ' TEXT column. Its previous contents do not survive this step.
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN TIPARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN NUMARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN FORARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN OBSARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN ARC1ARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN NOMARC1ARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN EXTARC1ARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN ARC2ARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN EXTARC2ARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN NOMARC2ARC")) 'drop column o create 
        Sql(Arregla_Sql("ALTER TABLE ARC DROP COLUMN TXTARC")) 'drop column o create 
        'CAMPO AÑADIDO
        Sql(Arregla_Sql("ALTER TABLE ARC ADD OBSARC TEXT")) 'create table, alter table...
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds CLIDEVE to DEVE.
    ''' </summary>
    Sub Version_884_885()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        'TABLA CREADA
        'CAMPO AÑADIDO
        Sql(Arregla_Sql("ALTER TABLE DEVE ADD CLIDEVE INTEGER")) 'create table, alter table...
        'TABLA NO MODIFICADA
        'TABLA ELIMINADA
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        ' CLIDEVE is nullable with no default, so existing DEVE rows hold NULL in it after this
        ' step.
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates DDPTCS, with five key columns and twenty nullable INTEGER columns C01 to C20. It
    ''' then adds twenty DECIMAL columns P01 to P20 to DDPTC.
    ''' </summary>
    Sub Version_883_884()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        'TABLA CREADA
        Sql(Arregla_Sql("CREATE TABLE DDPTCS(" &
        "	DOCDDPTCS CHAR(3) NOT NULL," &
        "	TIPDDPTCS CHAR(1) NOT NULL," &
        "	SERDDPTCS CHAR(3) NOT NULL," &
        "	NUMDDPTCS INTEGER NOT NULL," &
        "	LINDDPTCS INTEGER NOT NULL," &
        "	MODDDPTCS CHAR(15) NULL," &
        "	COLDDPTCS CHAR(4) NULL," &
        "	ALMDDPTCS INTEGER NULL," &
        "	C01DDPTCS INTEGER NULL," &
        "	C02DDPTCS INTEGER NULL," &
        "	C03DDPTCS INTEGER NULL," &
        "	C04DDPTCS INTEGER NULL," &
        "	C05DDPTCS INTEGER NULL," &
        "	C06DDPTCS INTEGER NULL," &
        "	C07DDPTCS INTEGER NULL," &
        "	C08DDPTCS INTEGER NULL," &
        "	C09DDPTCS INTEGER NULL," &
        "	C10DDPTCS INTEGER NULL," &
        "	C11DDPTCS INTEGER NULL," &
        "	C12DDPTCS INTEGER NULL," &
        "	C13DDPTCS INTEGER NULL," &
        "	C14DDPTCS INTEGER NULL," &
        "	C15DDPTCS INTEGER NULL," &
        "	C16DDPTCS INTEGER NULL," &
        "	C17DDPTCS INTEGER NULL," &
        "	C18DDPTCS INTEGER NULL," &
        "	C19DDPTCS INTEGER NULL," &
        "	C20DDPTCS INTEGER NULL)"))
        ' The key on DDPTCS depends on the engine: a clustered primary key added WITH NOCHECK on
        ' SQL Server, a unique index otherwise. Both list the columns as LIN, NUM, SER, DOC, TIP,
        ' not in declaration order, and both are sent to Sql without Arregla_Sql.
        If SqlServer Then
            Sql("ALTER TABLE DDPTCS WITH NOCHECK ADD CONSTRAINT [I_DDPTCS] PRIMARY KEY CLUSTERED (LINDDPTCS,NUMDDPTCS,SERDDPTCS,DOCDDPTCS,TIPDDPTCS) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX I_DDPTCS ON DDPTCS(LINDDPTCS,NUMDDPTCS,SERDDPTCS,DOCDDPTCS,TIPDDPTCS)")
        End If
        'CAMPO AÑADIDO
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P01DDPTC DECIMAL"))
        ' Each P column is its own statement, so under Iniciando7 a failure on one does not stop
        ' the others.
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P02DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P03DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P04DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P05DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P06DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P07DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P08DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P09DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P10DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P11DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P12DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P13DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P14DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P15DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P16DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P17DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P18DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P19DDPTC DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DDPTC ADD P20DDPTC DECIMAL"))
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds GASFIJART to ART, but only when Se_Sustituye_Tabla("ART") returns False.
    ''' </summary>
    Sub Version_882_883()
        'INSERTAR
        Dim MiNewVer As String
        Dim EsteElNum As Integer = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVer = Mid$(MiVersion, 1, 2) & Format$(EsteElNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' When Se_Sustituye_Tabla("ART") returns True, this step runs no DDL, yet the version
        ' below is still advanced from MiVersion.
        If Iniciando7 Then On Error Resume Next
        'CAMPO MODIFICADO
        If Not Se_Sustituye_Tabla("ART") Then Sql(Arregla_Sql("ALTER TABLE ART ADD GASFIJART DECIMAL")) 'create table, alter table...
        'REGISTROS
        'ACTUALIZAR LA VERSION
        MiVersion = MiNewVer
        ' After this UPDATE, MiVersion and VER hold the same value again.
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'")
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

End Class
