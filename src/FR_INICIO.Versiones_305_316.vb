' Moves the database schema and data forward one version at a time, with each Version_ sub on the
' form applying one step. All steps share the same frame: derive the next version string from
' MiVersion, write VER as "X" plus the current version, show progress in Abriendo, apply the
' step's statements through Datos, then store the new version in both MiVersion and the VERSION
' table. Each step computes its target from the MiVersion left by the previous one, and
' Version_312_313 alters the ACOM table that Version_311_312 creates, so the steps have to run in
' ascending order. Steps that test Pro_error return early without advancing and leave the X marker
' in VER; the other steps advance whatever their statements did.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    '///////////////////////////////////////////////////////////////////////////////////
    Sub Version_310_311()
        ' Upgrades from 310 to 311 by adding the ALMETX column to ETX; the version is advanced
        ' only if that statement reports success through Pro_error.
        Dim Nueva_Version As String
        Dim Glo_Version As Integer

        ' Reads characters 3 to 5 of MiVersion as a number and adds one. For example, "01310"
        ' gives 311, and the next line builds "01" & "311" = "01311". If those characters read
        ' 999, the result is 1000, which "000" formats as four digits and makes the string one
        ' character longer.
        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        ' The Depura log line and the Abriendo label name the catalogue being upgraded, so a
        ' stalled step can be matched to its database.
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and cursor before the long-running statements
        ' block the thread.
        Application.DoEvents()

        ' While Iniciando7 is set, a runtime error in any statement below is skipped and the next
        ' line runs. Otherwise the error leaves this sub before the version is advanced.
        If Iniciando7 Then On Error Resume Next

        Dim Pro_error As Boolean
        Dim Sql As String

        Sql = "ALTER TABLE ETX ADD ALMETX INT"
        ' Passing Pro_error and True asks Datos.Sql for an outcome flag. The step continues only
        ' when Pro_error is True after the call.
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        ' An early exit leaves VER as "X" plus the old version and MiVersion unchanged, so the
        ' marker shows that this step did not finish.
        If Not Pro_error Then Exit Sub

        'Actualiace número de versión
        MiVersion = Nueva_Version
        ' Writing the plain new version last replaces the X marker. This runs only after every
        ' checked statement above has succeeded.
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 309 to 310 by replacing the DAS check constraint. On databases where SqlServer
    ''' is False, this step only advances the version.
    ''' </summary>
    Sub Version_309_310()
        Dim Nueva_Version As String
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Sql As String

        'Modificamos el CHECK de las condiciones de la tabla DAS
        If SqlServer Then
            ' OBJECT_ID with type 'C' finds a check constraint by name, so the drop runs only if
            ' the constraint exists. Dropping it first lets the ADD below reuse the same name
            ' without a duplicate-name error.
            Sql = "IF OBJECT_ID('DAS_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DAS DROP CONSTRAINT DAS_RESTRICCIONES"
            Datos.Sql(Sql)

            ' WITH NOCHECK adds the rule without validating rows already in DAS. New and updated
            ' rows must have TIPDAS and CUEDAS greater than the empty string and ASIDAS above
            ' zero. Neither statement's outcome is tested, so the version advances even if they
            ' fail.
            Sql = "ALTER TABLE DAS WITH NOCHECK ADD CONSTRAINT DAS_RESTRICCIONES CHECK (TIPDAS > '' AND ASIDAS > 0 AND CUEDAS > '')"
            Datos.Sql(Sql)
        End If
        'Actualiace número de versión
        MiVersion = Nueva_Version
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 308 to 309 by creating the MESES lookup table and filling it with month
    ''' numbers 1 to 12 and their Spanish names.
    ''' </summary>
    Sub Version_308_309()
        Dim Pro_error As Boolean, Nueva_Version As String
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The table is created before any insert. If creation fails, the step stops without
        ' touching the version.
        Datos.Sql(Arregla_Sql("CREATE TABLE MESES (CODMES TINYINT, NOMMES CHAR(10))"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        ' Every insert is checked on its own, so a failure partway stops the step with only the
        ' earlier months stored and VER still carrying the X marker.
        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (1, 'Enero')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (2, 'Febrero')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (3, 'Marzo')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (4, 'Abril')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (5, 'Mayo')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (6, 'Junio')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (7, 'Julio')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (8, 'Agosto')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (9, 'Septiembre')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (10, 'Octubre')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (11, 'Noviembre')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Datos.Sql(Arregla_Sql("INSERT INTO MESES VALUES (12, 'Diciembre')"), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        'Actualiace número de versión
        MiVersion = Nueva_Version
        ' Reached only after all twelve inserts have reported success.
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 307 to 308 by rewriting one row of the PAR parameters table.
    ''' </summary>
    Sub Version_307_308()
        Dim Nueva_Version As String
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' MsgBox is modal, so nothing below runs until the user closes the warning. The wait
        ' cursor is already set at that point.
        MsgBox("*** AVISO *** Esta actualización puede tardar algunos minutos" & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")

        'Replace parámetros
        Datos.Sql("UPDATE PAR SET VALPAR = 'DOCCAR,TIPCAR,CDCCAR,NRCCAR,FECCAR,FPACAR,FEVCAR,IMPCAR,ESTCAR,CLICAR,LIQCAR,FLICAR,SRECAR,UFMCAR,AGECAR' WHERE CODPAR = 'ERDATOSCAR'")

        'Actualiace número de versión
        MiVersion = Nueva_Version
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 306 to 307 by adding the integer columns ORDCO1 to CO1 and ORDPA1 to PA1.
    ''' </summary>
    Sub Version_306_307()
        Dim Nueva_Version As String, Sql As String, Pro_error As Boolean
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Para permitir ordenar el menú de facturación
        Sql = "ALTER TABLE CO1 ADD ORDCO1 INT"
        ' The CO1 column must succeed before the PA1 column is tried. If it fails, neither is
        ' recorded as done and the version stays put.
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Sql = "ALTER TABLE PA1 ADD ORDPA1 INT"
        ' If this second column fails after the first succeeded, the step exits with ORDCO1
        ' already present. A rerun then starts again from the CO1 statement.
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        'Actualiace número de versión
        MiVersion = Nueva_Version
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 305 to 306 by adding the one-character columns VARDES and VARDF2 and four
    ''' DECIMAL columns, CA1CES to CA4CES, to CES.
    ''' </summary>
    Sub Version_305_306()
        Dim Nueva_Version As String, Sql As String, Pro_error As Boolean
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Para la armonización contable..........................................................................
        Sql = "ALTER TABLE DES ADD VARDES CHAR(1)"
        ' The six ALTER statements run in sequence, and each must report success through Pro_error
        ' before the next is attempted. A failure stops the chain at that column, and the columns
        ' already added remain.
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Sql = "ALTER TABLE DF2 ADD VARDF2 CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Sql = "ALTER TABLE CES ADD CA1CES DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Sql = "ALTER TABLE CES ADD CA2CES DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Sql = "ALTER TABLE CES ADD CA3CES DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Sql = "ALTER TABLE CES ADD CA4CES DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        'Actualiace número de versión
        MiVersion = Nueva_Version
        ' The version advances only once all six columns have been added without a reported error.
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 315 to 316 by adding nine customer-detail text columns to AGV. No statement's
    ''' outcome is checked, so the version advances even if some columns fail to be added.
    ''' </summary>
    Sub Version_315_316()
        Dim Nueva_Version As String
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Sql As String

        Sql = "ALTER TABLE AGV ADD RZSCLIAGV VARCHAR(50)"
        ' Datos.Sql is called here without the Pro_error argument, so a failed ALTER does not stop
        ' the remaining columns from being tried.
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE AGV ADD CIFCLIAGV VARCHAR(20)"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE AGV ADD NOMCLIAGV VARCHAR(50)"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE AGV ADD DIRCLIAGV VARCHAR(50)"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE AGV ADD POBCLIAGV VARCHAR(35)"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE AGV ADD CPOCLIAGV CHAR(8)"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE AGV ADD TELCLIAGV VARCHAR(15)"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE AGV ADD TE1CLIAGV VARCHAR(15)"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE AGV ADD TEXCLIAGV VARCHAR(15)"
        Datos.Sql(Arregla_Sql(Sql))

        'Actualiace número de versión
        MiVersion = Nueva_Version
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 314 to 315 by changing six existing PRA columns to DECIMAL with ALTER COLUMN,
    ''' which keeps their data where the engine can convert it.
    ''' </summary>
    Sub Version_314_315()
        Dim Nueva_Version As String
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Sql As String

        Sql = "ALTER TABLE PRA ALTER COLUMN DT1PRA DECIMAL"
        ' As in the 315 to 316 step, these calls carry no Pro_error flag. A column that cannot be
        ' converted is passed over, and the version still advances.
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE PRA ALTER COLUMN DT2PRA DECIMAL"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE PRA ALTER COLUMN DT3PRA DECIMAL"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE PRA ALTER COLUMN NETPRA DECIMAL"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE PRA ALTER COLUMN CAIPRA DECIMAL"
        Datos.Sql(Arregla_Sql(Sql))

        Sql = "ALTER TABLE PRA ALTER COLUMN CAFPRA DECIMAL"
        Datos.Sql(Arregla_Sql(Sql))


        'Actualiace número de versión
        MiVersion = Nueva_Version
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 313 to 314 by making sure USU contains a TAREAS user. This is a data change
    ''' rather than a schema change.
    ''' </summary>
    Sub Version_313_314()
        Dim Nueva_Version As String
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Sql As String, Ds_Tar As DataSet, Nu_tar As DataRow
        Dim Hay_Error As Boolean

        Sql = "SELECT * FROM USU WHERE CODUSU = 'TAREAS'"
        ' The step looks up the TAREAS row before inserting it, so rerunning it does not add a
        ' duplicate user.
        Ds_Tar = Datos.Sel(Sql)
        If Ds_Tar.Tables(0).Rows.Count = 0 Then
            Nu_tar = Datos.New_row("USU")
            Nu_tar("CODUSU") = "TAREAS"
            Nu_tar("NOMUSU") = "TAREAS PROGRAMADAS"
            Nu_tar("PASUSU") = "TAREAS"
            ' QuitarNulos is applied to the new row before saving. The Hay_Error value it sets is
            ' not read, and Graba runs either way.
            Version7.QuitarNulos(Nu_tar, True, Hay_Error)
            ' Datos.Graba saves the row built by Datos.New_row for USU with the code, name and
            ' password fields set above.
            Datos.Graba("USU", Nu_tar)
        End If


        'Actualiace número de versión
        MiVersion = Nueva_Version
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 312 to 313 by adding the FEEACOM date column and the HOEACOM decimal column to
    ''' ACOM. ACOM is created by Version_311_312, so that step must already have run.
    ''' </summary>
    Sub Version_312_313()
        Dim Nueva_Version As String, Sql As String, Pro_error As Boolean
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE ACOM ADD FEEACOM DATETIME"
        ' Each column has to report success before the next one is added. The version advances
        ' only after both succeed.
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub

        Sql = "ALTER TABLE ACOM ADD HOEACOM DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub


        'Actualiace número de versión
        MiVersion = Nueva_Version
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades from 311 to 312 by creating ACOM, keyed on the pair AGEACOM and FICACOM, with both
    ''' key columns declared NOT NULL.
    ''' </summary>
    Sub Version_311_312()
        Dim Pro_error As Boolean, Nueva_Version As String, Sql As String
        Dim Glo_Version As Integer

        Glo_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Glo_Version, "000")

        'Marcamos el número de versión con una X para chequear su actualización
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Cargamos el planing de Almacén
        Sql = "CREATE TABLE ACOM ( AGEACOM INTEGER NOT NULL ,  FICACOM CHAR(6) NOT NULL ,  DATACOM VARCHAR(10) ,  RECACOM CHAR(1) ,  NREACOM CHAR(1) ,  FECACOM DATETIME ,  HORACOM DECIMAL )  "
        ' The step exits before building the key if table creation does not report success,
        ' leaving VER with the X marker.
        Datos.Sql(Arregla_Sql(Sql), "", Pro_error, True)
        If Not Pro_error Then Exit Sub
        ' Only SQL Server gets a clustered primary key. Other engines get a unique index with the
        ' same name and columns, which also rejects duplicate AGEACOM and FICACOM pairs.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [ACOM] WITH NOCHECK ADD CONSTRAINT [I_ACOM] PRIMARY KEY CLUSTERED ([AGEACOM],[FICACOM]) ON [PRIMARY]")
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_ACOM] ON [ACOM]([AGEACOM],[FICACOM])")
        End If


        'Actualiace número de versión
        MiVersion = Nueva_Version
        ' The key and index statements above are not checked, so the version reaches 312 once the
        ' table itself exists.
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    '///////////////////////////////////////////////////////////////////////////////////
End Class
