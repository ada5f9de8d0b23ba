' These routines upgrade a company database's schema one version step at a time, each creating
' tables, adding columns or widening columns, while the startup form shows progress. Every routine
' follows the same pattern: derive the next version string from MiVersion, stamp the VERSION table
' with an 'X'-prefixed copy of the current version, run its DDL through Datos.Sql, and then store
' the new version in both MiVersion and VERSION. Because each step derives its target from
' MiVersion as it stands on entry, the routines are meant to run in ascending order, each one
' after the previous has advanced MiVersion. When Iniciando7 is set, errors in the DDL are skipped
' so the step still advances the version.
Imports Microsoft.PointOfService

Imports System.Drawing.Imaging
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

#End Region

    ''' <summary>
    ''' Creates the POR table with a primary key or unique index on CODPOR, and adds BASBAL to BAL
    ''' with every existing row set to zero.
    ''' </summary>
    Public Sub Version_856_857()
        'Añadido tabla POR y campo BAL
        Dim Subversion As String
        Dim Vernum As Integer
        ' Mid(MiVersion, 3, 3) takes characters 3 to 5 as the step number, and Mid(MiVersion, 1,
        ' 2) keeps the first two as a prefix. For "08856" this gives 856 + 1 = 857 and a
        ' Subversion of "08857". If the step number were 999, Format would give "1000" and the new
        ' string would be one character longer.
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        ' Writes the current version with an 'X' prefix before any schema change. If a statement
        ' later throws while Iniciando7 is off, the procedure exits here and VERSION is left
        ' holding this marked value instead of the new version.
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        ' Writes a log line through Depura naming the source version, the target version and the
        ' catalog being upgraded.
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        ' The wait cursor and DoEvents let the form repaint the progress label before the blocking
        ' DDL statements run on the UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' On Error Resume Next stays in force from here to the end of the procedure, so a failing
        ' CREATE or ALTER, for example on a column that already exists, is skipped. Without
        ' Iniciando7 the first error propagates to the caller.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '-- TABLA POR
        Dim Crear As String
        Crear = "CREATE TABLE POR ( CODPOR INTEGER NOT NULL ,  ENVIPOR CHAR(2),  ENVFPOR CHAR(2),  CLIIPOR INTEGER,  CLIFPOR INTEGER,  TOTIPOR DECIMAL,  TOTFPOR DECIMAL,  CPOIPOR VARCHAR(8),  CPOFPOR VARCHAR(8),  CPAIIPOR CHAR(2),  CPAIFPOR CHAR(2),  PORPOR CHAR(1),  FPAIPOR INTEGER,  FPAFPOR INTEGER,  PESIPOR DECIMAL,  PESFPOR DECIMAL,  VOLIPOR DECIMAL,  VOLFPOR DECIMAL,  OBSPOR MEMO,  IPOPORPOR CHAR(1),  IMPPOR DECIMAL,  PORIMPPOR DECIMAL,  PORPESPOR DECIMAL,  PORVOLPOR DECIMAL ) "
        ' Only the CREATE TABLE text is passed through Arregla_Sql before it runs; the index
        ' statements below are sent as written.
        Crear = Arregla_Sql(Crear)
        Datos.Sql(Crear, "")

        ' SQL Server gets a clustered primary key constraint, added WITH NOCHECK so existing rows
        ' are not validated; any other engine gets a unique index on the same key column under the
        ' same name I_POR.
        If SqlServer Then
            Dim Indice As String
            Indice = "ALTER TABLE [POR] WITH NOCHECK ADD CONSTRAINT [I_POR] PRIMARY KEY CLUSTERED ([CODPOR]) ON [PRIMARY]"
            Datos.Sql(Indice, "")

        Else
            Dim Indice As String
            Indice = "CREATE UNIQUE INDEX [I_POR] ON [POR]([CODPOR])"
            Datos.Sql(Indice, "")

        End If


        '-- Campo BAL
        Dim Sql0 As String = "ALTER TABLE BAL ADD BASBAL INTEGER"
        Datos.Sql(Sql0, "")

        ' Fills the new column with 0 so existing BAL rows hold a value rather than whatever the
        ' ALTER left in place.
        Sql0 = "UPDATE BAL SET BASBAL = 0"
        Datos.Sql(Sql0, "")


        ' MiVersion is advanced before VERSION is written, so the next step routine derives its
        ' own target from this new value.
        MiVersion = Subversion
        ' Overwrites the 'X' marker with the clean new version, which marks the step as complete
        ' in the database.
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the PLG table and its key on CODPLG using the same engine-dependent choice as the
    ''' POR step.
    ''' </summary>
    Public Sub Version_855_856()
        'Añadido tabla PLG
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        '-- TABLA PLG
        Dim Crear As String
        Crear = "CREATE TABLE PLG ( CODPLG INTEGER NOT NULL ,  FABPLG VARCHAR(5),  MOIPLG VARCHAR(30),  MOFPLG VARCHAR(30),  CATPLG VARCHAR(3),  IMPPLG DECIMAL ) "
        Crear = Arregla_Sql(Crear)
        Datos.Sql(Crear, "")

        ' Same branching as the POR step: a clustered primary key on SQL Server, otherwise a
        ' unique index named I_PLG.
        If SqlServer Then
            Dim Indice As String
            Indice = "ALTER TABLE [PLG] WITH NOCHECK ADD CONSTRAINT [I_PLG] PRIMARY KEY CLUSTERED ([CODPLG]) ON [PRIMARY]"
            Datos.Sql(Indice, "")

        Else
            Dim Indice As String
            Indice = "CREATE UNIQUE INDEX [I_PLG] ON [PLG]([CODPLG])"
            Datos.Sql(Indice, "")

        End If

        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the integer column DECBAL to BAL and sets it to 2 on every existing row.
    ''' </summary>
    Public Sub Version_854_855()
        'Añadido campo DECBAL
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' This ALTER is sent without passing through Arregla_Sql, unlike the ADD statements in the
        ' lower-numbered steps.
        Dim Sql0 As String = "ALTER TABLE BAL ADD DECBAL INTEGER"
        Datos.Sql(Sql0, "")
        ' Runs after the ALTER, so it relies on the column already existing. If the ALTER failed
        ' under Resume Next, this UPDATE fails as well and is skipped.
        Dim Sqld As String = "UPDATE BAL SET DECBAL = 2"
        Datos.Sql(Sqld, "")

        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds SITUACAC to CAC and FACCLP to CLP as one-character columns, with no default fill for
    ''' existing rows.
    ''' </summary>
    Public Sub Version_853_854()
        'Crear los 2 campos nuevos
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Sql0 As String = "ALTER TABLE CAC ADD SITUACAC CHAR(1)"
        Datos.Sql(Sql0, "")
        Dim Sqlba As String = "ALTER TABLE CLP ADD FACCLP CHAR(1)"
        Datos.Sql(Sqlba, "")


        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Widens DI1CLI in CLI and DI1PRO in PRO to VARCHAR(100) using ALTER COLUMN, which changes the
    ''' type in place and keeps the data.
    ''' </summary>
    Public Sub Version_852_853()
        'Cambiar tamaño de los campos Di1 en los maestros de clientes y proveedores
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' ALTER COLUMN restates the whole column type, so any nullability not written here follows
        ' the engine's default for that statement.
        Dim Sql0 As String = "ALTER TABLE CLI ALTER COLUMN DI1CLI VARCHAR(100)"
        Datos.Sql(Sql0, "")
        Dim Sql1 As String = "ALTER TABLE PRO ALTER COLUMN DI1PRO VARCHAR(100)"
        Datos.Sql(Sql1, "")

        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds SUFORDBCO to BCO and seeds it from the existing SUFBCO value of each row.
    ''' </summary>
    Public Sub Version_851_852()
        'Añadido campo SufOrdBco
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Sql0 As String = "ALTER TABLE BCO ADD SUFORDBCO CHAR(3)"
        ' The ADD statement goes through Arregla_Sql; the follow-up UPDATE below is sent
        ' unchanged.
        Sql0 = Comun_Publico.Arregla_Sql(Sql0)
        Datos.Sql(Sql0, "")
        ' Copies SUFBCO into the new column row by row. It depends on the ADD above having
        ' succeeded, and it runs without a WHERE clause, so it touches every row.
        Sql0 = "UPDATE BCO SET SUFORDBCO = SUFBCO"
        Datos.Sql(Sql0, "")

        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Widens the address-type columns of many tables to VARCHAR(100), each with its own ALTER
    ''' COLUMN statement.
    ''' </summary>
    Public Sub Version_850_851()
        'Ampliar a 100 los campos de dirección
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Each statement runs on its own. Under Resume Next, a table or column that does not exist
        ' in this database fails alone and the remaining statements still run.
        Dim Sql0 As String = "ALTER TABLE DIE ALTER COLUMN DieDie VARCHAR(100)"
        Datos.Sql(Sql0, "")
        Dim Sql0b As String = "ALTER TABLE FAUDIE ALTER COLUMN DieDie VARCHAR(100)"
        Datos.Sql(Sql0b, "")
        Dim Sql0c As String = "ALTER TABLE DIP ALTER COLUMN DieDip VARCHAR(100)"
        Datos.Sql(Sql0c, "")
        Dim Sql0d As String = "ALTER TABLE FAUDIP ALTER COLUMN DieDip VARCHAR(100)"
        Datos.Sql(Sql0d, "")
        ' FAUETI is altered twice, once here for DIEFAUETI and again further down for DIRFAUETI,
        ' because they are two separate columns.
        Dim Sql1 As String = "ALTER TABLE FAUETI ALTER COLUMN DIEFAUETI VARCHAR(100)"
        Datos.Sql(Sql1, "")
        Dim Sql1b As String = "ALTER TABLE PDDIE ALTER COLUMN DIEPDDIE VARCHAR(100)"
        Datos.Sql(Sql1b, "")
        ' Paired tables such as FAUAFC and AFC receive the same column name and width, which keeps
        ' their column definitions identical after the step.
        Dim Sql2a As String = "ALTER TABLE FAUAFC ALTER COLUMN DirAfc VARCHAR(100)"
        Datos.Sql(Sql2a, "")
        Dim Sql2b As String = "ALTER TABLE AFC ALTER COLUMN DirAfc VARCHAR(100)"
        Datos.Sql(Sql2b, "")
        Dim Sql202 As String = "ALTER TABLE FAUAFP ALTER COLUMN DirAfp VARCHAR(100)"
        Datos.Sql(Sql202, "")
        Dim Sql203 As String = "ALTER TABLE AFP ALTER COLUMN DirAfp VARCHAR(100)"
        Datos.Sql(Sql203, "")
        Dim Sql204 As String = "ALTER TABLE AGE ALTER COLUMN DirAge VARCHAR(100)"
        Datos.Sql(Sql204, "")
        Dim Sql205 As String = "ALTER TABLE BCO ALTER COLUMN DirBco VARCHAR(100)"
        Datos.Sql(Sql205, "")
        Dim Sql206 As String = "ALTER TABLE CCO ALTER COLUMN DIRCCO VARCHAR(100)"
        Datos.Sql(Sql206, "")
        Dim Sql207 As String = "ALTER TABLE CET ALTER COLUMN DIRCET VARCHAR(100)"
        Datos.Sql(Sql207, "")
        Dim Sql208 As String = "ALTER TABLE CFGGEN ALTER COLUMN DIRCFGGEN VARCHAR(100)"
        Datos.Sql(Sql208, "")
        Dim Sql209 As String = "ALTER TABLE CLI ALTER COLUMN DirCli VARCHAR(100)"
        Datos.Sql(Sql209, "")
        Dim Sql210 As String = "ALTER TABLE FAUCLI ALTER COLUMN DirCli VARCHAR(100)"
        Datos.Sql(Sql210, "")
        Dim Sql2aa As String = "ALTER TABLE AGV ALTER COLUMN DIRCLIAGV VARCHAR(100)"
        Datos.Sql(Sql2aa, "")
        Dim Sql24 As String = "ALTER TABLE CLP ALTER COLUMN DIRCLP VARCHAR(100)"
        Datos.Sql(Sql24, "")
        Dim Sql311 As String = "ALTER TABLE EDIF ALTER COLUMN DIREDIF VARCHAR(100)"
        Datos.Sql(Sql311, "")
        Dim Sql32 As String = "ALTER TABLE ENV ALTER COLUMN DIRENV VARCHAR(100)"
        Datos.Sql(Sql32, "")
        Dim Sql38 As String = "ALTER TABLE ESPA ALTER COLUMN DIRESPA VARCHAR(100)"
        Datos.Sql(Sql38, "")
        Dim Sql42 As String = "ALTER TABLE ETIEAN ALTER COLUMN DIRETI VARCHAR(100)"
        Datos.Sql(Sql42, "")
        Dim Sql43 As String = "ALTER TABLE ETI ALTER COLUMN DirEti VARCHAR(100)"
        Datos.Sql(Sql43, "")
        Dim Sql44 As String = "ALTER TABLE ETIP ALTER COLUMN DIRETIP VARCHAR(100)"
        Datos.Sql(Sql44, "")
        Dim Sql45 As String = "ALTER TABLE FAUETI ALTER COLUMN DIRFAUETI VARCHAR(100)"
        Datos.Sql(Sql45, "")
        Dim Sql455 As String = "ALTER TABLE OPE ALTER COLUMN DIROPE VARCHAR(100)"
        Datos.Sql(Sql455, "")
        Dim Sql457 As String = "ALTER TABLE PDCLI ALTER COLUMN DIRPDCLI VARCHAR(100)"
        Datos.Sql(Sql457, "")
        Dim Sql51 As String = "ALTER TABLE FAUPRO ALTER COLUMN DirPro VARCHAR(100)"
        Datos.Sql(Sql51, "")
        Dim Sql52 As String = "ALTER TABLE PRO ALTER COLUMN DirPro VARCHAR(100)"
        Datos.Sql(Sql52, "")
        Dim Sql53 As String = "ALTER TABLE PRP ALTER COLUMN DIRPRP VARCHAR(100)"
        Datos.Sql(Sql53, "")

        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds a DATE column FECFCPAR to CPAR. From this step down the routines leave Buscar_Empresa
    ''' visible, because they do not hide it.
    ''' </summary>
    Public Sub Version_849_850()
        'Añadido 1 campo: FECFCPAR
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Arregla_Sql is applied to the ADD statement before execution, as in the other ADD steps
        ' below.
        Dim Sql0 As String = "ALTER TABLE CPAR ADD FECFCPAR DATE"
        Sql0 = Comun_Publico.Arregla_Sql(Sql0)
        Datos.Sql(Sql0, "")

        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds COLOCUMESA and COFOCUMESA to MESA as three-character strings.
    ''' </summary>
    Public Sub Version_848_849()
        'Añadido 2 campos: COLOCUMESA y COFOCUMESA
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Each column gets its own ALTER, so under Resume Next a failure on the first column does
        ' not stop the second from being added.
        Dim Sql0 As String = "ALTER TABLE MESA ADD COLOCUMESA VARCHAR(3)"
        Sql0 = Comun_Publico.Arregla_Sql(Sql0)
        Datos.Sql(Sql0, "")

        Dim Sql02 As String = "ALTER TABLE MESA ADD COFOCUMESA VARCHAR(3)"
        Sql02 = Comun_Publico.Arregla_Sql(Sql02)
        Datos.Sql(Sql02, "")

        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds ZONAGE to AGE as a string of up to 12 characters.
    ''' </summary>
    Public Sub Version_847_848()
        'Añadido ZONAGE
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Sql0 As String = "ALTER TABLE AGE ADD ZONAGE VARCHAR(12)"
        Sql0 = Comun_Publico.Arregla_Sql(Sql0)
        Datos.Sql(Sql0, "")

        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Lowest step in this set. It adds COLIMPMESA and COFIMPMESA as three-character strings and
    ''' TARMESA as a single character, all to MESA.
    ''' </summary>
    Public Sub Version_846_847()
        'Añadido 3 campos: COLIMPMESA, COFIMPMESA, TARMESA
        Dim Subversion As String
        Dim Vernum As Integer
        Vernum = Val(Mid(MiVersion, 3, 3)) + 1
        Subversion = Mid(MiVersion, 1, 2) & Format(Vernum, "000")
        Dim Sql As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Subversion & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Subversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Sql0 As String = "ALTER TABLE MESA ADD COLIMPMESA VARCHAR(3)"
        Sql0 = Comun_Publico.Arregla_Sql(Sql0)
        Datos.Sql(Sql0, "")

        Dim Sql02 As String = "ALTER TABLE MESA ADD COFIMPMESA VARCHAR(3)"
        Sql02 = Comun_Publico.Arregla_Sql(Sql02)
        Datos.Sql(Sql02, "")

        ' TARMESA is a fixed one-character column, while the two columns above are variable
        ' strings of up to three characters.
        Dim Sql00 As String = "ALTER TABLE MESA ADD TARMESA CHAR(1)"
        Sql00 = Comun_Publico.Arregla_Sql(Sql00)
        Datos.Sql(Sql00, "")


        ' As in every step, the in-memory version moves first and the database version second, so
        ' a failure on the final UPDATE leaves MiVersion ahead of the stored 'X' marker.
        MiVersion = Subversion
        Dim Sql2 = "UPDATE VERSION SET VER = '" & Subversion & "'"
        Datos.Sql(Sql2, "")
        Abriendo.Text = "Nueva versión " & Subversion & " actualizada"
        Application.DoEvents()
    End Sub
End Class
