' Brings a database schema forward one version per routine, from 902 up to 913, as routines of the
' startup form. Each routine derives the next version code from MiVersion and first stamps the
' VERSION table with the old code prefixed by X. It then shows progress on the Abriendo label
' while pumping the message loop and runs its schema changes or seed rows through Datos.Sql.
' Finally it stores the new code in both MiVersion and the VERSION table. MiVersion is the shared
' state: each routine reads it and leaves it one higher, so calling the routines in ascending
' order walks the schema up one step at a time. When Iniciando7 is set, statements that fail are
' skipped instead of raising.
Imports MailKit
Imports MimeKit
Imports System.Data.OleDb

Imports System.Management
Imports System.IO.Ports
Imports System.Threading.Thread
Imports System.Math

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    '#########################################################################################################################
    Sub Version_912_913()
        Dim Codigo As String
        Dim NumVersion As Integer
        ' The new code keeps the first two characters and adds one to characters three to five.
        ' For example, "ZZ912" gives Val("912") + 1 = 913 and Codigo "ZZ913". The step depends
        ' only on MiVersion, not on this routine's name. A non-numeric middle makes Val return 0,
        ' which gives "001". From 999 the result is "1000", and the code grows to six characters.
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        ' Before any schema change, VER holds the old code with an X in front. A run that stops
        ' partway therefore leaves that X-prefixed value in place instead of either plain version
        ' code.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        ' Writes the source and target codes and the current Glo_Catalogo to the Depura log, so
        ' each step can be traced per catalogue.
        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        ' Hides the company search so it cannot be used while the schema is changing.
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        ' The wait cursor and the label text only appear because DoEvents lets the form repaint
        ' before the blocking statements run.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' The error handler is switched on only when Iniciando7 is true. A failing ALTER, such as
        ' adding a column that already exists, is then skipped and the routine still reaches the
        ' final version write. Without the flag, the first error leaves the procedure, and VER
        ' keeps its X-prefixed value.
        If Iniciando7 Then On Error Resume Next
        'insertando campo
        Datos.Sql(Arregla_Sql("ALTER TABLE CDPTC ADD SRE2CDPTC VARCHAR(20)"))

        ' Each column addition is a separate statement, so with errors being skipped one failed
        ' ALTER does not stop the others.
        Datos.Sql(Arregla_Sql("ALTER TABLE CDPTC ADD SRE3CDPTC VARCHAR(20)"))

        Datos.Sql(Arregla_Sql("ALTER TABLE DIEMODE ADD SREDIEMODE VARCHAR(20)"))

        Datos.Sql(Arregla_Sql("ALTER TABLE DDCTC ADD NCADDCTC INTEGER"))

        Datos.Sql(Arregla_Sql("ALTER TABLE DDPTC ADD NCADDPTC INTEGER"))

        ' MiVersion is set before VER is written. With errors being skipped, the in-memory code
        ' advances even if that UPDATE fails.
        MiVersion = Codigo
        ' Replaces the X-prefixed marker with the plain new code, which marks this step as done.
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        ' Pumps messages once more so the completion text is drawn before the next step starts.
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_911_912()
        Dim Codigo As String
        Dim NumVersion As Integer
        Dim Cadena As String
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' The two branches add the same columns. On SQL Server they are added as NOT NULL with a
        ' default of 0 or an empty string, which fills existing rows. The other branch adds them
        ' as nullable with no default, so existing rows get nulls.
        If SQLSERVER Then
            Datos.Sql(Arregla_Sql("ALTER TABLE DIEMODE ADD OB2DIEMODE MEMO"))
            Datos.Sql(Arregla_Sql("ALTER TABLE MODE ADD UPCMODE DECIMAL NOT NULL DEFAULT 0"))
            Datos.Sql(Arregla_Sql("ALTER TABLE DORTM ADD LOTDORTM VARCHAR(20) NOT NULL DEFAULT ''"))
            ' The statement is built in Cadena first and then passed through Arregla_Sql, the same
            ' route as the literal statements above.
            Cadena = "ALTER TABLE DORTM ADD ALMDORTM INTEGER NOT NULL DEFAULT 0"
            Datos.Sql(Arregla_Sql(Cadena))
            Cadena = "ALTER TABLE TC1 ADD DTTATC1 INTEGER NOT NULL DEFAULT 0"
            Datos.Sql(Arregla_Sql(Cadena))
            Cadena = "ALTER TABLE TC1 ADD HTTATC1 INTEGER NOT NULL DEFAULT 0"
            Datos.Sql(Arregla_Sql(Cadena))
        Else
            ' MEMO is passed as written on both branches. Whatever it needs on each engine is left
            ' to Arregla_Sql.
            Datos.Sql(Arregla_Sql("ALTER TABLE DIEMODE ADD OB2DIEMODE MEMO"))
            Datos.Sql(Arregla_Sql("ALTER TABLE MODE ADD UPCMODE DECIMAL"))
            Datos.Sql(Arregla_Sql("ALTER TABLE DORTM ADD LOTDORTM VARCHAR(20)"))
            Cadena = "ALTER TABLE DORTM ADD ALMDORTM INTEGER"
            Datos.Sql(Arregla_Sql(Cadena))
            Cadena = "ALTER TABLE TC1 ADD DTTATC1 INTEGER"
            Datos.Sql(Arregla_Sql(Cadena))
            Cadena = "ALTER TABLE TC1 ADD HTTATC1 INTEGER"
            Datos.Sql(Arregla_Sql(Cadena))
        End If

        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_910_911()
        Dim Codigo As String
        Dim NumVersion As Integer
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' Errors are skipped here as in the other steps. This single ALTER is sent straight to
        ' Datos.Sql without Arregla_Sql.
        If Iniciando7 Then On Error Resume Next
        'insertando campo
        Datos.Sql("ALTER TABLE SOC ADD EANSOC VARCHAR(13)")

        ' Writes back the code computed from MiVersion at the top of the routine.
        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_909_910()
        Dim Codigo As String
        Dim NumVersion As Integer
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' The PAR inserts come before the table changes. When errors are skipped, inserting these
        ' codes again on a rerun does not stop the routine.
        If Iniciando7 Then On Error Resume Next
        ' Seeds three parameter rows in the SOCIO category for user XTODOS. They go in as the
        ' literal strings shown in VALPAR.
        Datos.Sql("INSERT INTO PAR ( USUPAR, CODPAR, NOMPAR, VALPAR, CATPAR ) VALUES ( 'XTODOS', 'SOCIO01','Raiz del EAN13 de Tarjeta Socio Cliente','11222xxxxxxxC','SOCIO')")
        Datos.Sql("INSERT INTO PAR ( USUPAR, CODPAR, NOMPAR, VALPAR, CATPAR ) VALUES ( 'XTODOS', 'SOCIO02','Puntos por cada € de compra','1','SOCIO')")
        ' VALPAR is text, so the value is stored exactly as written, with a comma as the decimal
        ' mark. It is not parsed here.
        Datos.Sql("INSERT INTO PAR ( USUPAR, CODPAR, NOMPAR, VALPAR, CATPAR ) VALUES ( 'XTODOS', 'SOCIO03','Importe en € por cada punto para generar vale-descuento','0,01','SOCIO')")

        ' Adds the columns that link order lines and customers to the new SOC records before SOC
        ' itself is created.
        Datos.Sql("ALTER TABLE DPL ADD EA4DPL VARCHAR(13)")
        Datos.Sql("ALTER TABLE CLI ADD SOCCLI VARCHAR(13)")
        ' Creates SOC with all six columns NOT NULL. Only this statement goes through Arregla_Sql,
        ' since it contains the Ñ column name and DECIMAL types.
        Datos.Sql(Arregla_Sql("CREATE TABLE SOC(	CODSOC INTEGER NOT NULL,	CLISOC INTEGER NOT NULL,	AÑOSOC INTEGER NOT NULL,	MESSOC INTEGER NOT NULL,	PTOSOC DECIMAL NOT NULL,	IMPSOC DECIMAL NOT NULL	)"))
        ' CODSOC is made unique either way. On SQL Server it becomes a clustered primary key added
        ' WITH NOCHECK. On other engines a unique index with the same name, I_SOC, is created.
        If SQLSERVER Then
            Datos.Sql("ALTER TABLE SOC WITH NOCHECK ADD CONSTRAINT [I_SOC] PRIMARY KEY CLUSTERED (CODSOC) ON [PRIMARY]")
        Else
            Datos.Sql("CREATE UNIQUE INDEX I_SOC ON SOC(CODSOC)")
        End If

        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_908_909()
        Dim Codigo As String
        Dim NumVersion As Integer
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' Both DECIMAL columns are added without Arregla_Sql or precision, so existing rows get
        ' nulls.
        If Iniciando7 Then On Error Resume Next
        Datos.Sql("ALTER TABLE DPL ADD MT2DPL DECIMAL")
        Datos.Sql("ALTER TABLE DPL ADD PESDPL DECIMAL")

        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_907_908()
        Dim Codigo As String
        Dim NumVersion As Integer
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' The three DPL columns are independent. One failing, when errors are skipped, leaves the
        ' other two to run.
        If Iniciando7 Then On Error Resume Next
        Datos.Sql("ALTER TABLE DPL ADD PALDPL INTEGER")

        Datos.Sql("ALTER TABLE DPL ADD CONDPL INTEGER")

        Datos.Sql("ALTER TABLE DPL ADD PRCDPL VARCHAR(30)")

        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_906_907()
        Dim Codigo As String
        Dim NumVersion As Integer
        Dim i As Short
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' Adds fifty columns, named by zero-padded index. For example, i = 7 gives U07ARTCLR and i
        ' = 50 gives U50ARTCLR, each VARCHAR(6). A Short counter is enough for the range 1 to 50.
        For i = 1 To 50
            Datos.Sql("ALTER TABLE ARTCLR ADD U" & Format(i, "00") & "ARTCLR VARCHAR(6)")
        Next i

        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_905_906()
        Dim Codigo As String
        Dim NumVersion As Integer
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' One column is added to DAC, sent without Arregla_Sql.
        If Iniciando7 Then On Error Resume Next
        Datos.Sql("ALTER TABLE DAC ADD TRABALDAC INTEGER")

        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_904_905()
        Dim Codigo As String
        Dim NumVersion As Integer
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' Adds a ten-character column to DIEMODE, sent as written without Arregla_Sql.
        If Iniciando7 Then On Error Resume Next
        Datos.Sql("ALTER TABLE DIEMODE ADD VENDIEMODE VARCHAR(10)")

        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_903_904()
        Dim Codigo As String
        Dim NumVersion As Integer
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' This step changes the type of an existing column instead of adding one. It is the only
        ' ALTER COLUMN in these steps.
        If Iniciando7 Then On Error Resume Next
        Datos.Sql("ALTER TABLE ETIEAN ALTER COLUMN TXT TEXT")

        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

    '#########################################################################################################################
    Sub Version_902_903()
        Dim Codigo As String
        Dim NumVersion As Integer
        NumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        Codigo = Mid(MiVersion, 1, 2) & Format(NumVersion, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")


        ' Unlike the later steps, this one leaves Buscar_Empresa visible. Only the label, cursor
        ' and log are updated.
        Depura("Actualizando versión " & MiVersion & " a " & Codigo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Codigo & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' The same conditional error skipping covers the single CLA column added through
        ' Arregla_Sql below.
        If Iniciando7 Then On Error Resume Next
        Datos.Sql(Arregla_Sql("ALTER TABLE CLA ADD QUETARCLA CHAR(1)"))

        ' After this, MiVersion holds the new code, which the next step in order uses as its
        ' starting point.
        MiVersion = Codigo
        Datos.Sql("UPDATE VERSION SET VER = '" & Codigo & "'")
        Abriendo.Text = "Nueva versión " & Codigo & " actualizada"
        Application.DoEvents()
    End Sub

End Class
