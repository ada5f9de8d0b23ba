' Steps a database schema forward one version at a time, from 595 through 601, with one procedure
' per step. Every procedure follows the same sequence. It derives the next version string from the
' shared MiVersion and stamps the VERSION table with an X-prefixed copy of the current version. It
' then sends its ALTER or CREATE statements through Arregla_Sql and Datos.Sql, and finally writes
' the new version to both MiVersion and the table. Later steps change objects that earlier ones
' create, such as the NOM table, so the steps have to run in ascending order.
Partial Public Class FR_INICIO

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Widens VOLETI and adds CLIFAC columns to CRC, CPC and CAC, which on SQL Server are
    ''' backfilled from CLI. It also adds columns to ARA, ART, FAM, NOM, SUB and, on SQL Server
    ''' only, WDPE.
    ''' </summary>
    Sub Version_600_601()
        Dim MiVersion2 As String
        Dim VersionStr As Integer
        Dim Sp As String
        Dim Mens As String

        ' The new version keeps the first two characters and increments the number in characters 3
        ' to 5. With "600" there, Val gives 600, adding one gives 601, and Format pads it to
        ' "601". Val returns 0 for non-numeric text, which gives "001". At 999 the result is
        ' "1000", four digits, because "000" only sets a minimum width.
        VersionStr = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersion2 = Mid(MiVersion, 1, 2) & Format(VersionStr, "000")
        ' The X prefix marks the stored version as mid-update. The statement has no WHERE, so
        ' every row of VERSION is overwritten. If the step stops before the final update, the
        ' table keeps this marked value.
        Sp = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sp, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " + "Actualizando versión " & MiVersion & " a " & MiVersion2 + ". Espere..."
        ' The wait cursor and the DoEvents call let the progress label repaint before the series
        ' of statements keeps the UI thread busy.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            ' When Iniciando7 is set, each failing statement is skipped and the remaining ones
            ' still run, for instance an ALTER that adds a column that already exists. When it is
            ' not set, any error that reaches this procedure ends it before the version is
            ' advanced, leaving the X mark in place.
            On Error Resume Next
        End If
        '------------------------------------------------------------------------------------------------------------------
        Sp = Arregla_Sql("ALTER TABLE ETI ALTER COLUMN VOLETI DECIMAL")
        Datos.Sql(Sp, "", False, True)
        '------------------------------------------------------------------------------------------------------------------
        If SqlServer Then
            ' On SQL Server, these ARA, ART and FAM columns are added only when
            ' Se_Sustituye_Tabla("ART") returns False. The other engine gets them unconditionally.
            If Not Se_Sustituye_Tabla("ART") Then
                Mens = "ALTER TABLE ARA ADD DENARA DECIMAL"
                Sp = Arregla_Sql(Mens)
                Datos.Sql(Sp, "", False, True)
                Mens = "ALTER TABLE ARA ADD PEHARA DECIMAL"
                Sp = Arregla_Sql(Mens)
                Datos.Sql(Sp, "", False, True)
                Mens = "ALTER TABLE ART ADD DENUNMART DECIMAL"
                Sp = Arregla_Sql(Mens)
                Datos.Sql(Sp, "", False, True)
                ' Only this SQL Server form gives CADART a default of 0. The other branch adds the
                ' column without a default.
                Mens = "ALTER TABLE ART ADD CADART INTEGER DEFAULT 0"
                Sp = Arregla_Sql(Mens)
                Datos.Sql(Sp, "", False, True)
                Mens = "ALTER TABLE FAM ADD ISNFAM CHAR(1)"
                Sp = Arregla_Sql(Mens)
                Datos.Sql(Sp, "", False, True)
                Mens = "ALTER TABLE FAM ADD DTECFAM MEMO"
                Sp = Arregla_Sql(Mens)
                Datos.Sql(Sp, "", False, True)
                If SqlServer Then
                    Mens = "ALTER TABLE FAM ADD IMAFAM IMAGE"
                    Sp = Arregla_Sql(Mens)
                    Datos.Sql(Sp, "", False, True)
                Else
                    Mens = "ALTER TABLE FAM ADD IMAFAM OLEOBJECT"
                    Sp = Arregla_Sql(Mens)
                    Datos.Sql(Sp, "", False, True)
                End If
            End If
        Else
            Mens = "ALTER TABLE ARA ADD DENARA DECIMAL"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
            Mens = "ALTER TABLE ARA ADD PEHARA DECIMAL"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
            Mens = "ALTER TABLE ART ADD DENUNMART DECIMAL"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
            Mens = "ALTER TABLE ART ADD CADART INTEGER"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
            Mens = "ALTER TABLE FAM ADD ISNFAM CHAR(1)"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
            If SqlServer Then
                Mens = "ALTER TABLE FAM ADD IMAFAM IMAGE"
                Sp = Arregla_Sql(Mens)
                Datos.Sql(Sp, "", False, True)
            Else
                Mens = "ALTER TABLE FAM ADD IMAFAM OLEOBJECT"
                Sp = Arregla_Sql(Mens)
                Datos.Sql(Sp, "", False, True)
            End If
        End If

        ' These three columns are added for both engines and have to exist before the SQL Server
        ' backfill further down.
        Mens = "ALTER TABLE CRC ADD CLIFACCRC INTEGER"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE CPC ADD CLIFACCPC INTEGER"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE CAC ADD CLIFACCAC INTEGER"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        '------------------------------------------------------------------------------------------------------------------
        If SqlServer Then
            ' On SQL Server, a NOT NULL column with DEFAULT 0 is filled with 0 in existing rows,
            ' while the other engine gets a plain nullable column. NOM is the table created by
            ' Version_598_599, so that step must already have run. PREWDPE on WDPE is added only
            ' on SQL Server.
            Mens = "ALTER TABLE NOM ADD IN6NOM DECIMAL NOT NULL DEFAULT 0"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
            '------------------------------------------------------------------------------------------------------------------
            Mens = "ALTER TABLE WDPE ADD PREWDPE DECIMAL NOT NULL DEFAULT 0"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
        Else
            Mens = "ALTER TABLE NOM ADD IN6NOM DECIMAL"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
        End If
        '------------------------------------------------------------------------------------------------------------------
        Mens = "ALTER TABLE SUB ADD DTECSUB MEMO"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE SUB ADD ISNSUB CHAR(1)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        If SqlServer Then
            Mens = "ALTER TABLE SUB ADD IMASUB IMAGE"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
        Else
            Mens = "ALTER TABLE SUB ADD IMASUB OLEOBJECT"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
        End If
        '------------------------------------------------------------------------------------------------------------------
        If SqlServer Then
            ' Copies CLIFACCLI from the CLI row whose CODCLI equals CLICRC. It skips rows whose
            ' ESTCRC is 'X' and CLI values that are null or 0, since ISNULL maps null to 0. The
            ' UPDATE ... FROM join is SQL Server syntax and is sent without Arregla_Sql, so on the
            ' other engine the new columns stay empty.
            Sp = "UPDATE CRC SET CLIFACCRC = CLIFACCLI FROM CRC INNER JOIN CLI ON CLICRC = CODCLI WHERE ESTCRC <> 'X' AND ISNULL(CLIFACCLI,0) <> 0"
            Datos.Sql(Sp, "", False, True)
            ' The same backfill for CPC, joined on CLICPC and filtered on ESTCPC. The next
            ' statement does the same for CAC through CLICAC and ESTCAC.
            Sp = "UPDATE CPC SET CLIFACCPC = CLIFACCLI FROM CPC INNER JOIN CLI ON CLICPC = CODCLI WHERE ESTCPC <> 'X' AND ISNULL(CLIFACCLI,0) <> 0"
            Datos.Sql(Sp, "", False, True)
            Sp = "UPDATE CAC SET CLIFACCAC = CLIFACCLI FROM CAC INNER JOIN CLI ON CLICAC = CODCLI WHERE ESTCAC <> 'X' AND ISNULL(CLIFACCLI,0) <> 0"
            Datos.Sql(Sp, "", False, True)
        End If
        '------------------------------------------------------------------------------------------------------------------
        MiVersion = MiVersion2
        Sp = "UPDATE VERSION SET VER = '" & MiVersion2 & "'"
        Datos.Sql(Sp, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion2 & " actualizada"
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Adds a percentage-like column to OPECC and one INTEGER column each to CRP, CPP and CFP.
    ''' </summary>
    Sub Version_599_600()
        Dim MiVersion2 As String
        Dim VersionStr As Integer
        Dim Sp As String
        Dim Mens As String

        ' Same derivation as in the other steps: here "599" becomes "600".
        VersionStr = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersion2 = Mid(MiVersion, 1, 2) & Format(VersionStr, "000")
        ' The version row carries the X mark for as long as the statements below are running.
        Sp = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sp, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " + "Actualizando versión " & MiVersion & " a " & MiVersion2 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next
        End If
        '------------------------------------------------------------------------------------------------------------------
        If SqlServer Then
            ' On SQL Server, existing OPECC rows receive 100 through the NOT NULL DEFAULT. On the
            ' other engine POROPECC is added with no default.
            Mens = "ALTER TABLE OPECC ADD POROPECC DECIMAL NOT NULL DEFAULT 100"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
        Else
            Mens = "ALTER TABLE OPECC ADD POROPECC DECIMAL"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
        End If
        '------------------------------------------------------------------------------------------------------------------
        Mens = "ALTER TABLE CRP ADD OPECRP INTEGER"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE CPP ADD OPECPP INTEGER"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE CFP ADD OPECFP INTEGER"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        '------------------------------------------------------------------------------------------------------------------
        MiVersion = MiVersion2
        Sp = "UPDATE VERSION SET VER = '" & MiVersion2 & "'"
        Datos.Sql(Sp, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion2 & " actualizada"
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Creates the NOM table together with its key on ANONOM, MESNOM and OPENOM.
    ''' </summary>
    Sub Version_598_599()
        Dim MiVersion2 As String
        Dim VersionStr As Integer
        Dim Sp As String
        Dim Mens As String

        ' Here "598" becomes "599".
        VersionStr = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersion2 = Mid(MiVersion, 1, 2) & Format(VersionStr, "000")
        Sp = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sp, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " + "Actualizando versión " & MiVersion & " a " & MiVersion2 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next
        End If
        '------------------------------------------------------------------------------------------------------------------
        Mens = "CREATE TABLE NOM ( ANONOM INTEGER NOT NULL ,  MESNOM INTEGER NOT NULL ,  OPENOM INTEGER NOT NULL ,  IN1NOM DECIMAL NOT NULL ,  IN2NOM DECIMAL NOT NULL ,  IN3NOM DECIMAL NOT NULL ,  IN4NOM DECIMAL NOT NULL ,  PTSNOM DECIMAL NOT NULL ,  TXTNOM MEMO )"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        ' The key allows one row per combination of ANONOM, MESNOM and OPENOM. On SQL Server it is
        ' a clustered primary key, and elsewhere it is a unique index named I_NOM. Both statements
        ' are written with bracketed names and bypass Arregla_Sql. If the CREATE TABLE failed
        ' while errors are being resumed, this statement also fails and is skipped.
        If SqlServer Then
            Sp = "ALTER TABLE [NOM] WITH NOCHECK ADD CONSTRAINT [I_NOM] PRIMARY KEY CLUSTERED ([ANONOM],[MESNOM],[OPENOM]) ON [PRIMARY]"
            Datos.Sql(Sp, "", False, True)
        Else
            Sp = "CREATE UNIQUE INDEX [I_NOM] ON [NOM]([ANONOM],[MESNOM],[OPENOM])"
            Datos.Sql(Sp, "", False, True)
        End If
        '------------------------------------------------------------------------------------------------------------------
        MiVersion = MiVersion2
        Sp = "UPDATE VERSION SET VER = '" & MiVersion2 & "'"
        Datos.Sql(Sp, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion2 & " actualizada"
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Adds ten CHAR(4) columns, C11MODE through C20MODE, to the MODE table.
    ''' </summary>
    Sub Version_597_598()
        Dim MiVersion2 As String
        Dim VersionStr As Integer
        Dim Sp As String
        Dim Mens As String

        ' Here "597" becomes "598".
        VersionStr = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersion2 = Mid(MiVersion, 1, 2) & Format(VersionStr, "000")
        Sp = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sp, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " + "Actualizando versión " & MiVersion & " a " & MiVersion2 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next
        End If
        '------------------------------------------------------------------------------------------------------------------
        Mens = "ALTER TABLE MODE ADD C11MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C12MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C13MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C14MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C15MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C16MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C17MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C18MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C19MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE MODE ADD C20MODE CHAR(4)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        '------------------------------------------------------------------------------------------------------------------
        MiVersion = MiVersion2
        Sp = "UPDATE VERSION SET VER = '" & MiVersion2 & "'"
        Datos.Sql(Sp, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion2 & " actualizada"
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Adds a flag to FPA and three columns to CFC: a one-character flag, a date and a
    ''' ten-character text.
    ''' </summary>
    Sub Version_596_597()
        Dim MiVersion2 As String
        Dim VersionStr As Integer
        Dim Sp As String
        Dim Mens As String

        ' Here "596" becomes "597".
        VersionStr = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersion2 = Mid(MiVersion, 1, 2) & Format(VersionStr, "000")
        Sp = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sp, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " + "Actualizando versión " & MiVersion & " a " & MiVersion2 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next
        End If
        '------------------------------------------------------------------------------------------------------------------
        If SqlServer Then
            ' On SQL Server, existing FPA rows get 'N' through the NOT NULL DEFAULT. The other
            ' engine adds the column with no default.
            Mens = "ALTER TABLE FPA ADD ENVTALFPA CHAR(1) NOT NULL DEFAULT 'N'"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
        Else
            Mens = "ALTER TABLE FPA ADD ENVTALFPA CHAR(1)"
            Sp = Arregla_Sql(Mens)
            Datos.Sql(Sp, "", False, True)
        End If
        '------------------------------------------------------------------------------------------------------------------
        Mens = "ALTER TABLE CFC ADD EMSONCFC CHAR(1)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE CFC ADD EMFECCFC DATETIME"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        Mens = "ALTER TABLE CFC ADD EMUSUCFC CHAR(10)"
        Sp = Arregla_Sql(Mens)
        Datos.Sql(Sp, "", False, True)
        '------------------------------------------------------------------------------------------------------------------
        MiVersion = MiVersion2
        Sp = "UPDATE VERSION SET VER = '" & MiVersion2 & "'"
        Datos.Sql(Sp, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion2 & " actualizada"
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Changes no schema. It only advances the stored version, still passing through the X mark on
    ''' the way.
    ''' </summary>
    Sub Version_595_596()
        Dim MiVersion2 As String
        Dim VersionStr As Integer
        Dim Sp As String

        ' Here "595" becomes "596".
        VersionStr = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersion2 = Mid(MiVersion, 1, 2) & Format(VersionStr, "000")
        Sp = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sp, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " + "Actualizando versión " & MiVersion & " a " & MiVersion2 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next
        End If
        '------------------------------------------------------------------------------------------------------------------
        MiVersion = MiVersion2
        Sp = "UPDATE VERSION SET VER = '" & MiVersion2 & "'"
        Datos.Sql(Sp, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion2 & " actualizada"
        Application.DoEvents()
        '------------------------------------------------------------------------------------------------------------------
    End Sub

End Class
