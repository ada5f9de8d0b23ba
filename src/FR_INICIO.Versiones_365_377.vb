' Steps the database schema and data up one version at a time, from 365 through 377. Each method
' runs the same sequence: derive the target version from MiVersion, write an X-prefixed marker
' into VERSION.VER, log with Depura, show progress in Abriendo, apply its own schema or data
' change, then store the new number in both MiVersion and VER. The target comes from MiVersion,
' not from the method's name, so the methods have to run in ascending order, each after the
' previous one has advanced MiVersion. Most changes branch on SqlServer, because only the SQL
' Server statements declare NOT NULL or DEFAULT.
Option Explicit On
Imports MailKit
Imports MimeKit
Imports CrystalDecisions.CrystalReports.Engine
Imports MailKit.Net.Smtp
Imports MailKit.Net.Imap
Imports MailKit.Search
Imports System.Management
Imports System.ServiceProcess
Imports System.Security.Cryptography

Partial Public Class FR_INICIO
    Inherits Form

    ''' <summary>
    ''' Sets TARART to 'S' on every ART row unless one of the three Empresa checks is true.
    ''' </summary>
    Public Sub Version_376_377()
        Dim QQ As String, NUEVA As Integer
        ' Characters 3 to 5 of MiVersion hold the counter and the first two are kept unchanged;
        ' for example "01376" gives 376 + 1 = 377, and Format pads it back to three digits, so QQ
        ' becomes "01377".
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        ' This marker is replaced only by the final UPDATE, so any error that leaves the method
        ' early keeps the X prefix in VER.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Pumps the message loop so the label text and the wait cursor repaint before the blocking
        ' SQL runs.
        Application.DoEvents()
        ' When Iniciando7 is true, a failing statement from here to the end of the method is
        ' skipped and the version still advances, for example an ALTER TABLE for a column that
        ' already exists; otherwise the error goes to the caller with VER still marked.
        If Iniciando7 Then On Error Resume Next

        ' The UPDATE has no WHERE clause, so it touches every article row.
        If Not (Empresa("CCH") Or Empresa("CELDA") Or Empresa("PROFESA")) Then Sql("UPDATE ART SET TARART = 'S'")

        ' MiVersion must be updated before the next method runs, because that method derives its
        ' own target from it.
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Changes no table: nothing runs between the marker and the final UPDATE, so a call only moves
    ''' MiVersion and VER on by one.
    ''' </summary>
    Public Sub Version_375_376()
        Dim QQ As String, NUEVA As Integer
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        Select Case SqlServer

        End Select

        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the PDEVBCO and MDEVBCO decimal columns to BCO.
    ''' </summary>
    Public Sub Version_374_375()
        Dim QQ As String, NUEVA As Integer, PAUX As String
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' On SQL Server, existing rows get 0 in both new columns through the DEFAULT; the other
        ' branch adds them with no default.
        If SqlServer Then
            PAUX = "ALTER TABLE BCO ADD PDEVBCO DECIMAL DEFAULT 0"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE BCO ADD MDEVBCO DECIMAL DEFAULT 0"
            Sql(Arregla_Sql(PAUX))
        Else
            ' This branch declares no default, so the column has no value set here for rows that
            ' already exist.
            PAUX = "ALTER TABLE BCO ADD PDEVBCO DECIMAL"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE BCO ADD MDEVBCO DECIMAL"
            Sql(Arregla_Sql(PAUX))
        End If
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the one-character DTCLART column to ART; only the SQL Server form gives it the default
    ''' 'S'.
    ''' </summary>
    Public Sub Version_373_374()
        Dim QQ As String, NUEVA As Integer
        Dim PAUX As String
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            PAUX = "ALTER TABLE ART ADD DTCLART CHAR(1) DEFAULT 'S'"
            Sql(Arregla_Sql(PAUX))
        Else
            PAUX = "ALTER TABLE ART ADD DTCLART CHAR(1)"
            Sql(Arregla_Sql(PAUX))
        End If
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' The whole step is delegated to Comprobaciones_V8; its errors fall under the same Iniciando7
    ''' rule as the ALTER statements elsewhere.
    ''' </summary>
    Public Sub Version_372_373()
        Dim QQ As String, NUEVA As Integer
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' Runs after the X marker has been written, so a failure that escapes it leaves VER
        ' marked.
        Comprobaciones_V8()


        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds fifty numbered accumulator columns to HINM in a single version step.
    ''' </summary>
    Public Sub Version_371_372()
        Dim QQ As String, NUEVA As Integer
        Dim PAUX As String, I As Integer
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' The loop index becomes the column suffix; I = 7 produces ACUHINM_7, and the loop ends
        ' with ACUHINM_50.
        For I = 1 To 50
            If SqlServer Then
                ' Each column is a separate ALTER TABLE, so with errors suppressed a column that
                ' already exists fails on its own while the rest are still added.
                PAUX = "ALTER TABLE HINM ADD ACUHINM_" & I & " DECIMAL NOT NULL DEFAULT 0"
                Sql(Arregla_Sql(PAUX))
            Else
                PAUX = "ALTER TABLE HINM ADD ACUHINM_" & I & " DECIMAL"
                Sql(Arregla_Sql(PAUX))
            End If
        Next I
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the single ACUHINM decimal column to HINM, NOT NULL with default 0 on SQL Server only.
    ''' </summary>
    Public Sub Version_370_371()
        Dim QQ As String, NUEVA As Integer
        Dim PAUX As String
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            PAUX = "ALTER TABLE HINM ADD ACUHINM DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(PAUX))
        Else
            PAUX = "ALTER TABLE HINM ADD ACUHINM DECIMAL "
            Sql(Arregla_Sql(PAUX))
        End If
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds RCODHINM (ten characters) and RLINHINM (integer) to HINM.
    ''' </summary>
    Public Sub Version_369_370()
        Dim QQ As String, NUEVA As Integer
        Dim PAUX As String
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            ' On SQL Server the NOT NULL columns need a default so the ALTER can fill rows that
            ' already exist, which is why they get an empty string and 0.
            PAUX = "ALTER TABLE HINM ADD RCODHINM CHAR(10) NOT NULL DEFAULT ''"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE HINM ADD RLINHINM INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(PAUX))
        Else
            PAUX = "ALTER TABLE HINM ADD RCODHINM CHAR(10) "
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE HINM ADD RLINHINM INTEGER "
            Sql(Arregla_Sql(PAUX))
        End If
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds ESPALM to ALM; on SQL Server existing rows get 'N'.
    ''' </summary>
    Public Sub Version_368_369()
        Dim QQ As String, NUEVA As Integer
        Dim PAUX As String
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            PAUX = "ALTER TABLE ALM ADD ESPALM CHAR(1) NOT NULL DEFAULT 'N'"
            Sql(Arregla_Sql(PAUX))
        Else
            PAUX = "ALTER TABLE ALM ADD ESPALM CHAR(1)"
            Sql(Arregla_Sql(PAUX))
        End If

        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds PV5ART, PV6ART, MG5ART and MG6ART to ART, the first two with default 0 and the last two
    ''' with default 999.99 on SQL Server.
    ''' </summary>
    Public Sub Version_367_368()
        Dim QQ As String, NUEVA As Integer
        Dim PAUX As String
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            PAUX = "ALTER TABLE ART ADD PV5ART DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE ART ADD PV6ART DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(PAUX))
            ' The MG columns default to 999.99 where the PV columns default to 0; the non-SQL
            ' Server branch gives neither one a default.
            PAUX = "ALTER TABLE ART ADD MG5ART DECIMAL NOT NULL DEFAULT 999.99"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE ART ADD MG6ART DECIMAL NOT NULL DEFAULT 999.99"
            Sql(Arregla_Sql(PAUX))
        Else
            PAUX = "ALTER TABLE ART ADD PV5ART DECIMAL"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE ART ADD PV6ART DECIMAL"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE ART ADD MG5ART DECIMAL"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE ART ADD MG6ART DECIMAL"
            Sql(Arregla_Sql(PAUX))
        End If
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds TIPHINM (one character) and ASIHINM (integer) to HINM, NOT NULL with '' and 0 on SQL
    ''' Server.
    ''' </summary>
    Public Sub Version_366_367()
        Dim QQ As String, NUEVA As Integer
        Dim PAUX As String
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            PAUX = "ALTER TABLE HINM ADD TIPHINM CHAR(1) NOT NULL DEFAULT ''"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE HINM ADD ASIHINM INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(PAUX))
        Else
            PAUX = "ALTER TABLE HINM ADD TIPHINM CHAR(1)"
            Sql(Arregla_Sql(PAUX))
            PAUX = "ALTER TABLE HINM ADD ASIHINM INTEGER"
            Sql(Arregla_Sql(PAUX))
        End If
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Installs the FN_INM_VALOR scalar function on SQL Server; for any other engine this version
    ''' only advances the version number.
    ''' </summary>
    Public Sub Version_365_366()
        Dim QQ As String, NUEVA As Integer
        Dim PAUX As String
        NUEVA = Val(Mid(MiVersion, 3, 3)) + 1
        QQ = Mid(MiVersion, 1, 2) & Format(NUEVA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")  'Deja la version en 000 por si falla la
        '                                                        actualizacion del SGE
        Depura("Actualizando versión " & MiVersion & " a " & QQ & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & QQ & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' The function is written in T-SQL and found through SYSOBJECTS, so it is created only
        ' when SqlServer is true.
        If SqlServer Then
            PAUX = "FN_INM_VALOR"
            ' Dropping any existing scalar function (TYPE 'FN') of the same name first lets the
            ' following CREATE succeed when this step runs again.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & PAUX & "' AND TYPE = 'FN') DROP FUNCTION " & PAUX)
            ' The function returns the COSINM of the INM rows for @COD dated in or before year
            ' @ANO, plus the summed IMPHINM of the HINM rows for that code up to the same year;
            ' ISNULL turns "no HINM rows" into 0. For example, an INM cost of 1000 and HINM
            ' amounts of 200 and -50, where only the 200 falls in or before @ANO, returns 1200;
            ' with no INM row, @VALOR stays at 0.
            Sql("CREATE FUNCTION " & PAUX & " (@COD VARCHAR(15), @ANO INTEGER) RETURNS DECIMAL(16,2) " _
             & " AS  " _
             & " BEGIN  " _
             & " DECLARE @VALOR DECIMAL(16,2), @VARIACIONES DECIMAL(16,2)" _
             & " SET @VALOR = 0" _
             & " SELECT @VALOR = @VALOR + COSINM FROM INM WHERE CODINM = @COD AND YEAR(FECINM) <= @ANO" _
             & " SELECT @VARIACIONES = ISNULL(SUM(IMPHINM),0) FROM HINM WHERE CODHINM = @COD AND YEAR(FECHINM) <= @ANO" _
             & " SET @VALOR = @VALOR + @VARIACIONES" _
             & " RETURN @VALOR" _
             & " END ")
        End If

        ' Replaces the X marker with the plain new number, so the step counts as complete only
        ' after everything above has run or been skipped.
        MiVersion = QQ
        Sql("UPDATE VERSION SET VER = '" & QQ & "'")
        Abriendo.Text = "Nueva versión " & QQ & " actualizada"
        Application.DoEvents()
    End Sub

End Class
