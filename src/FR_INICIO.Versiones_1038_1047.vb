' Nine upgrade steps on the FR_INICIO form each move the database schema forward one version. They
' alter tables through Sql and Arregla_Sql, and one step also creates a table and a function.
' Every step uses the same frame: derive the next version string from MiVersion, store MiVersion
' with an X prefix in the VERSION table, show progress in Abriendo, run its DDL, then store the
' new version and assign it to MiVersion. Each step reads MiVersion rather than the version in its
' own name, so calling them in ascending order chains them, and a step called out of turn labels
' its work with whatever MiVersion holds. SqlServer selects engine-specific statements, and
' Iniciando7 decides whether failing statements are skipped.
Imports System.Data.SqlClient
Imports EPElib.EPPimDefaultObjectsTypes
Imports EPElib

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_1046_1047()

        Dim NewVersion As String
        Dim xversion As Integer


        ' The numeric part is characters 3 to 6 of MiVersion. For "011046", Mid gives "1046", Val
        ' gives 1046 and xversion becomes 1047. If that part is not numeric, Val returns 0 and the
        ' next number is 1.
        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        ' The two-character prefix is kept and the number is padded to four digits, so "011046"
        ' becomes "011047". Past 9999 the number has five digits and the string grows by one
        ' character.
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        ' VERSION holds this X-prefixed value while the DDL below runs. It is replaced only at the
        ' end of the step, so a step that stops midway leaves the marker in place.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        ' Abriendo shows the catalogue and both versions, and the DoEvents below lets the form
        ' repaint before the statements start.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' With Iniciando7 set, every later failing statement in this method is skipped and the
        ' step still records NewVersion. With it clear, the first error leaves the method with
        ' VERSION still marked and MiVersion unchanged.
        If Iniciando7 Then On Error Resume Next

        'CAMBIOS EN TABLAS ESTRUCTURAS TEMPORALES
        Sql(Arregla_Sql("ALTER TABLE CRP ADD DUAIIVCRP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPP ADD DUAIIVCPP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAP ADD DUAIIVCAP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD DUAIIVCFP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAS ADD DUAIIVCAS DECIMAL"), "", False, True)

        ' The same five tables CRP, CPP, CAP, CFP and CAS receive a second DECIMAL column, so each
        ' ends with two new columns whose names end in the table's own code.
        Sql(Arregla_Sql("ALTER TABLE CRP ADD DUABAICRP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPP ADD DUABAICPP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAP ADD DUABAICAP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD DUABAICFP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAS ADD DUABAICAS DECIMAL"), "", False, True)

        ' MiVersion advances before VERSION is written, so a step run next in the same session
        ' derives its version from NewVersion.
        MiVersion = NewVersion
        ' Overwriting the X-marked value with the plain NewVersion is what marks the step as
        ' complete.
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    '*********************************************
    Public Sub Version_1045_1046()
        Dim NewVersion As String
        Dim xversion As Integer

        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' SII gains a single VARCHAR(30) column. With Iniciando7 set, a failure here is skipped
        ' and the version is still advanced.
        Sql(Arregla_Sql("ALTER TABLE SII ADD SRESII VARCHAR(30)"), "", False, True)

        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub


    '*********************************************
    Public Sub Version_1044_1045()
        Dim NewVersion As String
        Dim xversion As Integer

        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The PAR row with code SIIFACREC is deleted with a plain statement, not passed through
        ' Arregla_Sql, before the SII changes.
        Sql("DELETE FROM PAR WHERE CODPAR = 'SIIFACREC'", "", False, True)

        Sql(Arregla_Sql("ALTER TABLE SII ADD FECPRESII DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII ADD HORPRESII DECIMAL"), "", False, True)
        ' ESTREGSII is changed in place to VARCHAR(10) rather than dropped and added again.
        Sql(Arregla_Sql("ALTER TABLE SII ALTER COLUMN ESTREGSII VARCHAR(10)"), "", False, True)

        ' Four groups of three columns, numbered 01 to 04, are dropped one statement each. With
        ' Iniciando7 set, a column that is already gone does not stop the remaining drops.
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN BAI01SII"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN PIV01SII"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN IIV01SII"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN PIV02SII"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN BAI02SII"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN IIV02SII"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN PIV03SII"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN BAI03SII"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN IIV03SII"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN PIV04SII"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN BAI04SII"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII DROP COLUMN IIV04SII"), "", False, True)


        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    '*********************************************
    Public Sub Version_1043_1044()
        Dim NewVersion As String
        Dim xversion As Integer

        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        ' S holds each statement in turn: the table, its key and, on SQL Server, the function's
        ' drop and create.
        Dim S As String

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        'NUEVA TABLA  SIIDET
        S = "CREATE TABLE SIIDET ( " &
            "REGSIIDET CHAR(6) NOT NULL ,  " &
            "DOCSIIDET CHAR(3) NOT NULL , " &
            "TIPSIIDET CHAR(1) NOT NULL , " &
            "NUMSIIDET INTEGER NOT NULL , " &
            "LINSIIDET INTEGER NOT NULL , " &
            "IVASIIDET DECIMAL(19,6) , " &
            "BAISIIDET DECIMAL(19,6) , " &
            "IIVSIIDET DECIMAL(19,6) )"
        ' SIIDET has five NOT NULL key columns and three DECIMAL(19,6) amounts. Its key is added
        ' by a separate statement below.
        Sql(Arregla_Sql(S), "", False, True)

        'LLAVE 
        If SqlServer Then
            ' On SQL Server the five columns form a clustered primary key named I_SIIDET.
            ' Otherwise a unique index of the same name over the same columns enforces the same
            ' uniqueness.
            S = "ALTER TABLE [SIIDET] WITH NOCHECK ADD CONSTRAINT [I_SIIDET] PRIMARY KEY CLUSTERED (" &
           "[REGSIIDET]," &
           "[DOCSIIDET]," &
           "[TIPSIIDET]," &
           "[NUMSIIDET]," &
           "[LINSIIDET]" &
           ") ON [PRIMARY]"
        Else
            S = "CREATE UNIQUE INDEX [I_SIIDET] " &
           "ON [SIIDET](" &
           "[REGSIIDET]," &
           "[DOCSIIDET]," &
           "[TIPSIIDET]," &
           "[NUMSIIDET]," &
           "[LINSIIDET]" &
           ")"
        End If
        ' The key statement goes to Sql without Arregla_Sql, unlike the CREATE TABLE. It must run
        ' after the table exists because it names SIIDET.
        Sql(S, "", False, True)

        'FUNCION DE VALIDACION DE NIFS
        Dim NOMBRE As String
        NOMBRE = "FN_ARR_NIF"
        ' FN_ARR_NIF is created only when SqlServer is set; on other engines this step adds the
        ' table and key only.
        If SqlServer Then
        ' Dropping any existing scalar function of that name first lets the CREATE below succeed
        ' when the step runs again.
        S = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NOMBRE & "' AND TYPE = 'FN') " &
            "DROP FUNCTION " & NOMBRE
        Sql(S, "", False, True)
        ' The function walks positions 1 to 50 of @NIF and keeps only characters in the ranges
        ' '0'-'9', 'A'-'Z' or 'a'-'z'. For example, 'B-12.345' yields 'B12345' because '-' and '.'
        ' match no range. Positions past the end give an empty SUBSTRING that matches nothing, and
        ' characters beyond position 50 are never read.
        S = "CREATE FUNCTION " & NOMBRE & " (@NIF VARCHAR(50)) " &
            "RETURNS VARCHAR(50) " &
            "AS " &
            " " &
            "BEGIN " &
            " " &
            "DECLARE @RET VARCHAR(50), @I INTEGER " &
            "SET @RET = '' " &
            "SET @I = 1 " &
            "WHILE @I <= 50 " &
            "BEGIN " &
            "   " &
            "IF (SUBSTRING(@NIF,@I,1) >= '0' AND SUBSTRING(@NIF,@I,1) <= '9') OR (SUBSTRING(@NIF,@I,1) >= 'A' AND SUBSTRING(@NIF,@I,1) <= 'Z') OR (SUBSTRING(@NIF,@I,1) >= 'a' AND SUBSTRING(@NIF,@I,1) <= 'z')  " &
            "    " &
            " SET @RET = @RET + SUBSTRING(@NIF,@I,1)  " &
            " " &
            "SET @I = @I + 1 " &
            "END " &
            " " &
            "RETURN @RET " &
            "END "
        Sql(S, "", False, True)
        End If

        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub


    '*********************************************
    Public Sub Version_1042_1043()
        Dim NewVersion As String
        Dim xversion As Integer

        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'CAMBIOS EN TABLAS ESTRUCTURAS TEMPORALES
        Sql(Arregla_Sql("ALTER TABLE CRP ADD DUAIVACRP DECIMAL"), "", False, True)
        ' Together with the CRP line above, this adds one DECIMAL column to each of CRP, CPP, CAP,
        ' CFP and CAS, each named with its table's code.
        Sql(Arregla_Sql("ALTER TABLE CPP ADD DUAIVACPP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAP ADD DUAIVACAP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD DUAIVACFP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAS ADD DUAIVACAS DECIMAL"), "", False, True)

        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    '*********************************************
    Public Sub Version_1041_1042()
        Dim NewVersion As String
        Dim xversion As Integer

        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' On SQL Server the two PRA columns are NOT NULL with defaults 1 and 9999999, which fills
        ' existing rows. On other engines they are added nullable with no default, so existing
        ' rows hold NULL.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE PRA ADD ALIPRA INTEGER NOT NULL DEFAULT 1"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE PRA ADD ALFPRA INTEGER NOT NULL DEFAULT 9999999"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE PRA ADD ALIPRA INTEGER"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE PRA ADD ALFPRA INTEGER"), "", False, True)
        End If

        'CAMBIOS EN TABLAS ESTRUCTURAS TEMPORALES
        Sql(Arregla_Sql("ALTER TABLE CRP ADD DUACRP VARCHAR(25)"), "", False, True)
        ' With the CRP line above, each of the five tables gets a VARCHAR(25) column. These are
        ' the same five tables that gain DECIMAL columns in the 1042 and 1046 steps.
        Sql(Arregla_Sql("ALTER TABLE CPP ADD DUACPP VARCHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAP ADD DUACAP VARCHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD DUACFP VARCHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAS ADD DUACAS VARCHAR(25)"), "", False, True)

        ' SII gains a DATE and a CHAR(2) column, and HCLI and HPRO each gain an INTEGER column
        ' below.
        Sql(Arregla_Sql("ALTER TABLE SII ADD FECREGSII DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SII ADD PERSII CHAR(2)"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE HCLI ADD ALMHCLI INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE HPRO ADD ALMHPRO INTEGER"), "", False, True)

        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    '*********************************************
    Public Sub Version_1040_1041()
        Dim NewVersion As String
        Dim xversion As Integer

        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Dim S As String

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'CAMBIOS EN LONGITUD DE CAMPO MARCA DE MARCAS, PRODUCTOS Y TARIFAS
        If Not Se_Sustituye_Tabla("MAR") Then
            ' This block runs only when Se_Sustituye_Tabla returns False for MAR. The key I_MAR is
            ' dropped first because CODMAR belongs to it, and on SQL Server a key column's type
            ' cannot be altered while the key exists. The key is recreated after the change.
            S = Arregla_Sql("ALTER TABLE MAR DROP CONSTRAINT I_MAR")
            Sql(S, "", False, True)
            ' NOT NULL is stated again in the new definition so CODMAR can carry the rebuilt key.
            S = Arregla_Sql("ALTER TABLE MAR ALTER COLUMN CODMAR CHAR(10) NOT NULL")
            Sql(S, "", False, True)
            ' The key is rebuilt as a clustered primary key on SQL Server and as a unique index
            ' elsewhere, the same split used for SIIDET.
            If SqlServer Then
                S = "ALTER TABLE [MAR] WITH NOCHECK ADD CONSTRAINT [I_MAR] PRIMARY KEY CLUSTERED (" &
                    "[CODMAR]) ON [PRIMARY]"
            Else
                S = "CREATE UNIQUE INDEX [I_MAR] " &
                    "ON [MAR]([CODMAR])"
            End If
            Sql(S, "", False, True)
        End If

        ' ART and both TC1 columns are changed to CHAR(10) regardless of the MAR check, giving
        ' them the same length as the new CODMAR.
        S = Arregla_Sql("ALTER TABLE ART ALTER COLUMN MARART CHAR(10)")
        Sql(S, "", False, True)
        S = Arregla_Sql("ALTER TABLE TC1 ALTER COLUMN DMARTC1 CHAR(10)")
        Sql(S, "", False, True)
        S = Arregla_Sql("ALTER TABLE TC1 ALTER COLUMN HMARTC1 CHAR(10)")
        Sql(S, "", False, True)
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    '*********************************************
    Public Sub Version_1039_1040()
        Dim NewVersion As String
        Dim xversion As Integer

        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Dim S As String

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'CAMBIOS PARA TENER REFERENCIA EXTERNA DE TIPO DE IDENTIFICACION FISCAL A DIFERENTES NIVELES
        S = Arregla_Sql("ALTER TABLE CLI ADD TIPIDECLI CHAR(2) NOT NULL DEFAULT '02'")
        Sql(S, "", False, True)
        ' CLI always gets its column, while PRO gets one only when Se_Sustituye_Tabla returns
        ' False for PRO. NOT NULL DEFAULT '02' fills existing rows in both tables.
        If Not Se_Sustituye_Tabla("PRO") Then
            S = Arregla_Sql("ALTER TABLE PRO ADD TIPIDEPRO CHAR(2) NOT NULL DEFAULT '02'")
            Sql(S, "", False, True)
        End If

        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    '*********************************************
    Public Sub Version_1038_1039()
        Dim NewVersion As String
        Dim xversion As Integer

        xversion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(xversion, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Dim S As String

        'ACTUALIZACIONES A NIVEL  .. (DEFINIDAS MANUALMENTE)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'CAMBIOS PARA FACTURA ELECTRÓNICA A3
        If Not Se_Sustituye_Tabla("PRO") Then
            ' PTCPRO is added only when Se_Sustituye_Tabla is False for PRO. DEFAULT 'J' gives
            ' existing rows a value, which the NOT NULL requires.
            S = Arregla_Sql("ALTER TABLE PRO ADD PTCPRO CHAR(1) NOT NULL DEFAULT 'J'")
            Sql(S, "", False, True)
        End If

        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

End Class
