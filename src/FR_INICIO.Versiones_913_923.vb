' Upgrades the application's database one version at a time, each Sub moving the stored version
' number forward by one step. Every step runs the same sequence: derive the next number from
' MiVersion, overwrite VERSION with an X-prefixed marker, show progress on the Abriendo label, run
' its own schema or data changes through Sql (usually wrapped in Arregla_Sql), then assign
' MiVersion and write the new number to VERSION. Each step computes its target from MiVersion
' rather than from its own name, so the steps must run in ascending order, each starting from the
' number the previous one left. Several steps branch on SqlServer to send backend-specific
' statements.
Imports Prinerex.Winsfacc
Imports System.Data.Odbc

Imports System.Media

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO.Ports
Imports System.Management

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the FN_CALC_HORAS scalar function on SQL Server; on any other backend only the
    ''' version number moves forward.
    ''' </summary>
    Sub Version_922_923()
        Dim NuevaVersion As String
        Dim Numero As Integer
        ' Characters 3 to 5 of MiVersion hold the running number; Val returns 0 for text that is
        ' not numeric, so a malformed value would produce 001 as the target.
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters and pads the number to three digits, so a value ending in
        ' 922 becomes the same prefix followed by 923; past 999 the number prints as four digits
        ' and the string grows by one character.
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' From here until the final UPDATE, VERSION.VER holds X followed by the old number, so a
        ' step that stops partway leaves a stored value that matches neither version.
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        ' DoEvents lets the form repaint the label and cursor before the statements below block
        ' the UI thread.
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim Copl As String
        If SqlServer Then
            ' The existing function is dropped first so that CREATE FUNCTION does not fail on a
            ' database where it already exists; TYPE 'FN' restricts the check to scalar functions.
            Copl = "FN_CALC_HORAS"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Copl & "' AND TYPE = 'FN') DROP FUNCTION " & Copl, "", False, True)

            ' Returns the span between two decimal hours. When the end is below the start and
            ' strictly between 0 and 5, it is treated as past midnight: start 22.5 and end 2 give
            ' 24 - 22.5 + 2 = 3.5. Any other pair is a plain difference, so start 10 and end 8
            ' give -2, and an end of exactly 0 also gives a negative result.
            Sql("CREATE FUNCTION " & Copl & " (@HORAINI DECIMAL(6,2), @HORAFIN DECIMAL(6,2)) RETURNS DECIMAL(6,2) AS " &
                " BEGIN " &
                " DECLARE @AUX DECIMAL(6,2)" &
                " IF @HORAFIN < @HORAINI AND @HORAFIN > 0 AND @HORAFIN < 5 BEGIN" &
                "    SET @AUX = 24 - @HORAINI + @HORAFIN" &
                " END ELSE BEGIN" &
                "    SET @AUX = @HORAFIN - @HORAINI" &
                " END" &
                " RETURN @AUX" &
                " END ", "", False, True)
        End If

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        ' The label reports success only after VERSION holds the new number; if execution stops
        ' earlier, the progress text stays on screen.
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds date, text and integer columns to VEI and COND, plus the binary column IMACOND, whose
    ''' type depends on the backend.
    ''' </summary>
    Sub Version_921_922()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim TABLA As String

        Sql(Arregla_Sql("ALTER TABLE VEI ADD ISEGVEI DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE VEI ADD FSEGVEI DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE VEI ADD CAMVEI VARCHAR(12)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE VEI ADD CODTRANVEI INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE VEI ADD CODCONDVEI INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE COND ADD CERTCOND CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE COND ADD ICERTCOND DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE COND ADD FCERTCOND DATE"), "", False, True)
        TABLA = "ALTER TABLE COND ADD ISNCOND CHAR(1)"
        Sql(Arregla_Sql(TABLA), "", False, True)
        ' SQL Server gets IMAGE for IMACOND; the other backend gets OLEOBJECT for the same column.
        If SqlServer Then
            TABLA = "ALTER TABLE COND ADD IMACOND IMAGE"
            Sql(Arregla_Sql(TABLA), "", False, True)
        Else
            TABLA = "ALTER TABLE COND ADD IMACOND OLEOBJECT"
            Sql(Arregla_Sql(TABLA), "", False, True)
        End If

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds PVMINART to ART and the TEXT column OBSCAS to CAS, with no backend branch.
    ''' </summary>
    Sub Version_920_921()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Sql(Arregla_Sql("ALTER TABLE ART ADD PVMINART DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAS ADD OBSCAS TEXT"), "", False, True)
        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds 30 CHAR(4) columns and two VARCHAR(65) columns to MODE, then 58 VARCHAR(20) columns to
    ''' TAL.
    ''' </summary>
    Sub Version_919_920()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim Tabla As String
        Dim i As Integer

        ' i runs from 21 to 50, and Format pads it to two digits, so the names run from C21MODE
        ' through C50MODE.
        For i = 21 To 50
            Tabla = "ALTER TABLE MODE ADD C" & Format(i, "00") & "MODE CHAR(4)"
            Sql(Arregla_Sql(Tabla), "", False, True)
        Next
        Tabla = "ALTER TABLE MODE ADD TE1MODE VARCHAR(65)"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE MODE ADD TE2MODE VARCHAR(65)"
        Sql(Arregla_Sql(Tabla), "", False, True)


        ' Produces N1T01TAL through N1T29TAL; the next loop repeats the same pattern with the N2T
        ' prefix.
        For i = 1 To 29
            Tabla = "ALTER TABLE TAL ADD N1T" & Format(i, "00") & "TAL VARCHAR(20)"
            Sql(Arregla_Sql(Tabla), "", False, True)
        Next
        For i = 1 To 29
            Tabla = "ALTER TABLE TAL ADD N2T" & Format(i, "00") & "TAL VARCHAR(20)"
            Sql(Arregla_Sql(Tabla), "", False, True)
        Next

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Extends stored list configuration in CFGPRE; unlike the neighbouring steps, it edits
    ''' configuration rows instead of the schema.
    ''' </summary>
    Sub Version_918_919()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        ' Hides Buscar_Empresa while the upgrade runs; this step and the ones below do so, while
        ' the three steps above do not.
        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim NFilas As DataSet
        Dim Sql2 As String

        ' Modificar filtro listados excepto DAP y jubilados
        Sql2 = "SELECT * FROM CFGPRE WHERE CLACFGPRE = 'LIS.M-CAP.DAP.SELLIS'"
        ' Only the first returned row is examined, and if the SELLIS key is absent, none of the
        ' three keys is changed.
        NFilas = Sel(Sql2, "", "", False, False, "", "", False)
        If NFilas.Tables(0).Rows.Count > 0 Then
            ' The InStr test makes the step repeatable: when ICO1DAP already appears in the value,
            ' nothing is appended a second time.
            If InStr(NFilas.Tables(0).Rows(0)("VALCFGPRE"), "ICO1DAP") = 0 Then
                ' The three keys each receive one more pipe-separated element: the field name, an
                ' empty element and 0. The SELLIS, NSELIS and TSELIS values therefore grow by the
                ' same count.
                Sql(Arregla_Sql("UPDATE CFGPRE SET VALCFGPRE = CAST(VALCFGPRE AS VARCHAR(1000)) + '|ICO1DAP' WHERE CLACFGPRE = 'LIS.M-CAP.DAP.SELLIS'"), "", False, True)        ' SIN FILTRO
                Sql(Arregla_Sql("UPDATE CFGPRE SET VALCFGPRE = CAST(VALCFGPRE AS VARCHAR(1000)) + '|' WHERE CLACFGPRE = 'LIS.M-CAP.DAP.NSELIS'"), "", False, True)        ' SIN FILTRO
                Sql(Arregla_Sql("UPDATE CFGPRE SET VALCFGPRE = CAST(VALCFGPRE AS VARCHAR(1000)) + '|0' WHERE CLACFGPRE = 'LIS.M-CAP.DAP.TSELIS'"), "", False, True)        ' SIN FILTRO
            End If
        End If

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds ICO1DAP to DAP, the field name that Version_918_919 appends to the list configuration.
    ''' </summary>
    Sub Version_917_918()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim Tabla As String

        Tabla = "ALTER TABLE DAP ADD ICO1DAP DECIMAL"
        Sql(Arregla_Sql(Tabla), "", False, True)

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds columns to MESA, CAC and COND, and gives every existing MESA row SALMESA = '1'.
    ''' </summary>
    Sub Version_916_917()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim Tabla As String

        Tabla = "ALTER TABLE MESA ADD SALMESA CHAR(1)"
        Sql(Arregla_Sql(Tabla), "", False, True)
        ' This must follow the ALTER above. It has no WHERE clause, so every row already present
        ' gets '1', and it is sent without passing through Arregla_Sql.
        Sql("UPDATE MESA SET SALMESA = '1'", "", False, True)

        Tabla = "ALTER TABLE MESA ADD POXPMESA INTEGER"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE MESA ADD POYPMESA INTEGER"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE MESA ADD TAXPMESA INTEGER"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE MESA ADD TAYPMESA INTEGER"
        Sql(Arregla_Sql(Tabla), "", False, True)

        ' Adds an integer column to CAC; a similar CODTRANVEI column is added to VEI in
        ' Version_921_922.
        Tabla = "ALTER TABLE CAC ADD CODTRANCAC INTEGER"
        Sql(Arregla_Sql(Tabla), "", False, True)

        Tabla = "ALTER TABLE COND ADD DIRCOND VARCHAR(50)"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE COND ADD POBCOND VARCHAR(35)"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE COND ADD CPOCOND CHAR(8)"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE COND ADD PRVCOND VARCHAR(12)"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE COND ADD TELCOND VARCHAR(15)"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE COND ADD TE1COND VARCHAR(15)"
        Sql(Arregla_Sql(Tabla), "", False, True)

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the TEXT column OBSWDPE to WDPE, with no backend branch.
    ''' </summary>
    Sub Version_915_916()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim Tabla As String

        Tabla = "ALTER TABLE WDPE ADD OBSWDPE TEXT"
        Sql(Arregla_Sql(Tabla), "", False, True)

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds KMDCLI and KMDDIE, drops two columns from TC1, adds GRUFPA to FPA and changes the type
    ''' of ART.CLRART.
    ''' </summary>
    Sub Version_914_915()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim Tabla As String

        ' On SQL Server, NOT NULL DEFAULT 0 fills existing rows with 0; the other branch adds
        ' nullable columns, so existing rows hold NULL there.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE CLI ADD KMDCLI DECIMAL NOT NULL DEFAULT 0"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DIE ADD KMDDIE DECIMAL NOT NULL DEFAULT 0"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE CLI ADD KMDCLI DECIMAL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DIE ADD KMDDIE DECIMAL"), "", False, True)
        End If

        If SqlServer Then
            Dim NFilas As DataSet
            Dim rwTabla As DataRow
            ' Constraint names containing TTATC on TC1 are collected first, because SQL Server
            ' refuses to drop a column while a constraint such as a default is bound to it. The
            ' LIKE pattern matches any constraint name containing that text, not only those tied
            ' to the two columns dropped below.
            NFilas = Sel("SELECT NAME FROM SYSOBJECTS WHERE PARENT_OBJ = OBJECT_ID('TC1') AND NAME LIKE '%TTATC%'", "", "", False, False, "", "", False)
            For Each rwTabla In NFilas.Tables(0).Rows
                ' rwTabla(0) is the NAME column of the query above, and each matching constraint
                ' is dropped with its own statement.
                Sql("ALTER TABLE TC1 DROP CONSTRAINT " & rwTabla(0), "", False, True)
            Next

        End If

        ' These drops run on both backends; on the non-SQL Server backend no constraints are
        ' removed beforehand.
        Tabla = "ALTER TABLE TC1 DROP COLUMN DTTATC1"
        Sql(Arregla_Sql(Tabla), "", False, True)

        Tabla = "ALTER TABLE TC1 DROP COLUMN HTTATC1"
        Sql(Arregla_Sql(Tabla), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE FPA ADD GRUFPA VARCHAR(10)"), "", False, True)

        ' ALTER COLUMN changes the type of an existing column in place, so values already stored
        ' in CLRART must fit CHAR(4).
        Sql(Arregla_Sql("ALTER TABLE ART ALTER COLUMN CLRART CHAR(4)"), "", False, True)

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the two VARCHAR(20) columns SRE2CDCTC and SRE3CDCTC to CDCTC, the earliest step in this
    ''' range.
    ''' </summary>
    Sub Version_913_914()
        Dim NuevaVersion As String
        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(Numero, "000")

        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        ' BORRAMOS LA ANTERIOR VERSION PORQUE DESPUES DE PROCESARLA
        ' SI NO GENERA ERROR SE QUEDA SIN ACTUALIZARSE
        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)

        Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        Dim Tabla As String

        Tabla = "ALTER TABLE CDCTC ADD SRE2CDCTC VARCHAR(20)"
        Sql(Arregla_Sql(Tabla), "", False, True)
        Tabla = "ALTER TABLE CDCTC ADD SRE3CDCTC VARCHAR(20)"
        Sql(Arregla_Sql(Tabla), "", False, True)

        ' ----------
        MiVersion = NuevaVersion
        ' ----------
        ' Actualiza la base de datos con la nueva version
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

End Class
