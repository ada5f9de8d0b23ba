' Upgrades the database schema one version step at a time, each public Sub moving the stored
' version forward by one. Every step follows the same path: derive the next version string from
' the shared MiVersion, mark the VERSION row with an 'X' prefix, log and show progress on the
' Abriendo label, run its DDL or data statements through Datos.Sql, and only then store the new
' version and update MiVersion. Each Sub computes its target from MiVersion rather than from its
' own name, so the steps must run in ascending order. Later steps also rely on columns added by
' earlier ones; Version_1162_1163, for example, fills columns created by Version_1161_1162.
Imports System.Data.SqlClient
Imports System.Management
Imports System.Math
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail
Imports MimeKit
Imports MailKit.Net.Smtp
Imports System.Drawing.Imaging
Imports System.Drawing.Printing

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " DECLARACIONES DE METODOS DE ACTUALIZACIÓN POR VERSION"


    ''' <summary>
    ''' Adds two DECIMAL(19,6) columns and one VARCHAR(15) column to DPK, then writes the new
    ''' version straight away without calling Version8.Views.
    ''' </summary>
    Public Sub Version_1164_1165()
        Dim V1 As String
        Dim x As Integer

        ' Characters 3 to 6 of MiVersion hold the numeric part. For a value like 'AB1164', Mid
        ' gives '1164', Val gives 1164 and x becomes 1165. Val yields 0 for non-numeric text, so a
        ' malformed version would produce '0001'.
        x = Val(Mid(MiVersion, 3, 4)) + 1
        ' The first two characters are kept and x is zero-padded back to four digits, so 'AB' &
        ' '1165' gives 'AB1165'. This string is both the value stored at the end and the one shown
        ' in the messages.
        V1 = Mid(MiVersion, 1, 2) & Format(x, "0000")
        '   GRABO NUEVA VERSION EN LA TABLA

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        ' The VERSION row now holds 'X' plus the old version and keeps it until the closing
        ' UPDATE. A step that stops partway therefore leaves a stored value that matches neither
        ' the old nor the new version.
        Depura("Actualizando versión " & MiVersion & " a " & V1 & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and the wait cursor before the SQL below keeps
        ' the UI thread busy.
        Application.DoEvents()

        'RUTINAS PARA ACTUALIZACIÓN
        If Iniciando7 Then On Error Resume Next
        ' When Iniciando7 is true, the On Error Resume Next above stays in effect for the rest of
        ' the Sub. A failing statement, such as adding a column that already exists, is then
        ' skipped and the version is still advanced. Otherwise the first error leaves the Sub with
        ' the 'X' mark in place.
        Dim SqlS As String
        SqlS = "ALTER TABLE DPK ADD PR1SCRDPK DECIMAL(19,6)"
        ' Each schema statement passes through Arregla_Sql, and Datos.Sql runs the text it
        ' returns.
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE DPK ADD PR2SCRDPK DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE DPK ADD ARTSCRDPK VARCHAR(15)"
        Datos.Sql(Arregla_Sql(SqlS))

        '*********** Actualiza versión en Tabla VERSION ***************
        MiVersion = V1
        ' MiVersion changes before the row is written, so the next step derives its target from V1
        ' even if this UPDATE is skipped under Resume Next.
        Datos.Sql("UPDATE VERSION SET VER = '" & V1 & "'")
        Abriendo.Text = "Nueva versión " & V1 & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds an IMAGE column and three fixed-width character columns to CFC, then calls
    ''' Version8.Views before recording the new version.
    ''' </summary>
    Public Sub Version_1163_1164()
        Dim V1 As String
        Dim x As Integer

        x = Val(Mid(MiVersion, 3, 4)) + 1
        V1 = Mid(MiVersion, 1, 2) & Format(x, "0000")
        '   GRABO NUEVA VERSION EN LA TABLA

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & V1 & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'RUTINAS PARA ACTUALIZACIÓN
        If Iniciando7 Then On Error Resume Next
        Dim SqlS As String
        SqlS = "ALTER TABLE CFC ADD VFQRCFC IMAGE"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFC ADD VFHUECFC CHAR(64)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFC ADD VFHANTCFC CHAR(64)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFC ADD VFESTCFC CHAR(2)"
        Datos.Sql(Arregla_Sql(SqlS))

        '*********** Actualiza versión en Tabla VERSION ***************

        Version8.Views()

        ' Version8.Views runs before the version is written. When errors are not suppressed, a
        ' failure there leaves the 'X' mark stored.
        MiVersion = V1
        Datos.Sql("UPDATE VERSION SET VER = '" & V1 & "'")
        Abriendo.Text = "Nueva versión " & V1 & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Fills the IV6, RQ6 and BA6 columns created by Version_1161_1162 in CRC, CPC, CAC and CFC and
    ''' in CRP, CPP, CAP and CFP. These are plain UPDATEs sent to Datos.Sql without Arregla_Sql.
    ''' </summary>
    Public Sub Version_1162_1163()
        Dim V1 As String
        Dim x As Integer

        x = Val(Mid(MiVersion, 3, 4)) + 1
        V1 = Mid(MiVersion, 1, 2) & Format(x, "0000")
        '   GRABO NUEVA VERSION EN LA TABLA

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & V1 & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'RUTINAS PARA ACTUALIZACIÓN
        If Iniciando7 Then On Error Resume Next
        Dim SqlS As String


        ' BA6 is set to 0 only where it is still NULL, so values already present are kept. Rows
        ' whose status column is 'X' are left out, and under standard SQL null comparison so are
        ' rows whose status is NULL.
        SqlS = "UPDATE CRC SET BA6CRC = 0 WHERE BA6CRC IS NULL AND EstCrc <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CPC SET BA6CPC = 0 WHERE BA6CPC IS NULL AND EstCpc <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CAC SET BA6CAC = 0 WHERE BA6CAC IS NULL AND EstCac <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CFC SET BA6CFC = 0 WHERE BA6CFC IS NULL AND ESTCFC <> 'X'"
        Datos.Sql(SqlS)

        ' Unlike BA6, IV6 and RQ6 are overwritten on every row whose status is not 'X'. Running
        ' this step again therefore resets any later values to 2 and 0.26.
        SqlS = "UPDATE CRC SET IV6CRC = 2, RQ6CRC = 0.26 WHERE EstCrc <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CPC SET IV6CPC = 2, RQ6CPC = 0.26 WHERE EstCpc <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CAC SET IV6CAC = 2, RQ6CAC = 0.26 WHERE EstCac <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CFC SET IV6CFC = 2, RQ6CFC = 0.26 WHERE EstCfc <> 'X'"
        Datos.Sql(SqlS)

        ' The same pair of updates is repeated for the P tables, each filtered by its own status
        ' column.
        SqlS = "UPDATE CRP SET BA6CRP = 0 WHERE BA6CRP IS NULL AND EstCrP <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CPP SET BA6CPP = 0 WHERE BA6CPP IS NULL AND EstCpP <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CAP SET BA6CAP = 0 WHERE BA6CAP IS NULL AND EstCaP <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CFP SET BA6CFP = 0 WHERE BA6CFP IS NULL AND ESTCFP <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CRP SET IV6CRP = 2, RQ6CRP = 0.26 WHERE EstCrP <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CPP SET IV6CPP = 2, RQ6CPP = 0.26 WHERE EstCpP <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CAP SET IV6CAP = 2, RQ6CAP = 0.26 WHERE EstCaP <> 'X'"
        Datos.Sql(SqlS)

        SqlS = "UPDATE CFP SET IV6CFP = 2, RQ6CFP = 0.26 WHERE EstCfP <> 'X'"
        Datos.Sql(SqlS)

        '*********** Actualiza versión en Tabla VERSION ***************


        Version8.Views()

        MiVersion = V1
        Datos.Sql("UPDATE VERSION SET VER = '" & V1 & "'")
        Abriendo.Text = "Nueva versión " & V1 & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Adds the IV6, RQ6 and BA6 DECIMAL(19,6) columns to eight tables and to FAUCDC, adds two
    ''' DECIMAL columns to WDPE, and recreates the scalar function FN_CLVHCLI.
    ''' </summary>
    Public Sub Version_1161_1162()
        Dim V1 As String
        Dim x As Integer

        x = Val(Mid(MiVersion, 3, 4)) + 1
        V1 = Mid(MiVersion, 1, 2) & Format(x, "0000")
        '   GRABO NUEVA VERSION EN LA TABLA

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & V1 & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'RUTINAS PARA ACTUALIZACIÓN
        If Iniciando7 Then On Error Resume Next
        Dim SqlS As String
        ' The columns are added without defaults, so existing rows hold NULL until
        ' Version_1162_1163 fills them.
        SqlS = "ALTER TABLE CRC ADD IV6CRC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CRC ADD RQ6CRC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CRC ADD BA6CRC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CPC ADD IV6CPC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CPC ADD RQ6CPC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CPC ADD BA6CPC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))


        SqlS = "ALTER TABLE CAC ADD IV6CAC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CAC ADD RQ6CAC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CAC ADD BA6CAC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFC ADD IV6CFC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFC ADD RQ6CFC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFC ADD BA6CFC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CRP ADD IV6CRP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CRP ADD RQ6CRP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CRP ADD BA6CRP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CPP ADD IV6CPP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CPP ADD RQ6CPP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CPP ADD BA6CPP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CAP ADD IV6CAP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CAP ADD RQ6CAP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CAP ADD BA6CAP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFP ADD IV6CFP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFP ADD RQ6CFP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CFP ADD BA6CFP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE FAUCDC ADD IV6FAUCDC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE FAUCDC ADD RQ6FAUCDC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE FAUCDC ADD BA6FAUCDC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))


        SqlS = "ALTER TABLE WDPE ADD PESWDPE DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE WDPE ADD F_PIEZWDPE DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(SqlS))

        '*****************************************************************

        Dim A As String = "FN_CLVHCLI"
        ' The function is dropped first when SYSOBJECTS lists a scalar function ('FN') under this
        ' name. This lets CREATE FUNCTION succeed whether or not an earlier run created it.
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = " & "'" & A & "' AND TYPE = 'FN') DROP FUNCTION " & A)
        ' Maps a two-character code to a label, so '12' returns 'EMAIL'. The codes are distinct,
        ' so at most one IF assigns, and '00' or any unlisted code returns an empty string. Every
        ' label fits the VARCHAR(20) return type. The text goes to Datos.Sql without Arregla_Sql,
        ' and WITH ENCRYPTION keeps the function definition out of the SQL Server catalog views.
        Datos.Sql("CREATE FUNCTION " & A & " (@CLVHCLI CHAR(2)) " &
                    "RETURNS VARCHAR(20) WITH ENCRYPTION AS " &
                    "BEGIN " &
                    "DECLARE @RET VARCHAR(30) " &
                    "SET @RET = '' " &
                    "IF @CLVHCLI = '00'    SET @RET = '' " &
                    "IF @CLVHCLI = '01'    SET @RET = 'RECLAMACIÓN' " &
                    "IF @CLVHCLI = '02'    SET @RET = 'ERROR DEL CLIENTE' " &
                    "IF @CLVHCLI = '03'    SET @RET = 'ERROR DE TRANSPORTE' " &
                    "IF @CLVHCLI = '04'    SET @RET = 'ERROR DE FÁBRICA' " &
                    "IF @CLVHCLI = '05'    SET @RET = 'ERROR DE MONTAJE' " &
                    "IF @CLVHCLI = '06'    SET @RET = 'RECONFIRMAC.PEDIDO' " &
                    "IF @CLVHCLI = '07'    SET @RET = 'TAREA PENDIENTE' " &
                    "IF @CLVHCLI = '08'    SET @RET = 'INCIDENCIA ABIERTA' " &
                    "IF @CLVHCLI = '09'    SET @RET = 'INCIDENCIA CERRADA' " &
                    "IF @CLVHCLI = '10'    SET @RET = 'LLAMADA TELEFÓNICA' " &
                    "IF @CLVHCLI = '11'    SET @RET = 'PROSPECTO COMERCIAL' " &
                    "IF @CLVHCLI = '12'    SET @RET = 'EMAIL' " &
                    "IF @CLVHCLI = '13'    SET @RET = 'EVENTO' " &
                    "IF @CLVHCLI = '14'    SET @RET = 'CRÉDITO Y CAUCIÓN' " &
                    "IF @CLVHCLI = '15'    SET @RET = 'LEADS / OFERTAS' " &
                    "IF @CLVHCLI = 'SE'    SET @RET = 'SII ENVÍO FACTURA' " &
                    "IF @CLVHCLI = 'SX'    SET @RET = 'SII ENVÍO OK' " &
                    "IF @CLVHCLI = 'SR'    SET @RET = 'SII ENVÍO ERROR' " &
                    "IF @CLVHCLI = 'SD'    SET @RET = 'SII ENVÍO DUPLICADO' " &
                    "RETURN @RET " &
                    "END ")
        '*********** Actualiza versión en Tabla VERSION ***************
        Version8.Views()

        MiVersion = V1
        Datos.Sql("UPDATE VERSION SET VER = '" & V1 & "'")
        Abriendo.Text = "Nueva versión " & V1 & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Sets the NRE and SRE columns of CDCTC and CDPTC to VARCHAR(40) and adds an RGS column to CLI
    ''' and to PRO.
    ''' </summary>
    Public Sub Version_1160_1161()
        Dim V1 As String
        Dim x As Integer

        x = Val(Mid(MiVersion, 3, 4)) + 1
        V1 = Mid(MiVersion, 1, 2) & Format(x, "0000")
        '   GRABO NUEVA VERSION EN LA TABLA

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & V1 & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'RUTINAS PARA ACTUALIZACIÓN
        If Iniciando7 Then On Error Resume Next
        Dim SqlS As String
        ' These four statements change columns that must already exist in CDCTC and CDPTC, rather
        ' than adding new ones like the two ADD statements below.
        SqlS = "ALTER TABLE CDCTC ALTER COLUMN NRECDCTC VARCHAR(40)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CDPTC ALTER COLUMN NRECDPTC VARCHAR(40)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CDCTC ALTER COLUMN SRECDCTC VARCHAR(40)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CDPTC ALTER COLUMN SRECDPTC VARCHAR(40)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE CLI ADD RGSCLI VARCHAR(20)"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE PRO ADD RGSPRO VARCHAR(20)"
        Datos.Sql(Arregla_Sql(SqlS))

        '*********** Actualiza versión en Tabla VERSION ***************
        Version8.Views()

        MiVersion = V1
        Datos.Sql("UPDATE VERSION SET VER = '" & V1 & "'")
        Abriendo.Text = "Nueva versión " & V1 & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds a CHAR(10) column to CCO and an INTEGER plus SMALLDATETIME pair to both USU and OPE.
    ''' Like Version_1164_1165, it does not call Version8.Views.
    ''' </summary>
    Public Sub Version_1159_1160()
        Dim V1 As String
        Dim x As Integer

        x = Val(Mid(MiVersion, 3, 4)) + 1
        V1 = Mid(MiVersion, 1, 2) & Format(x, "0000")
        '   GRABO NUEVA VERSION EN LA TABLA

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & V1 & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'RUTINAS PARA ACTUALIZACIÓN
        If Iniciando7 Then On Error Resume Next
        Dim SqlS As String
        SqlS = "ALTER TABLE CCO ADD EMPCCO CHAR(10)"
        Datos.Sql(Arregla_Sql(SqlS))

        ' USU and OPE receive the same two column types under matching names, CAMPAS and FULPAS
        ' followed by the table suffix.
        SqlS = "ALTER TABLE USU ADD CAMPASUSU INTEGER"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE USU ADD FULPASUSU SMALLDATETIME"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE OPE ADD CAMPASOPE INTEGER"
        Datos.Sql(Arregla_Sql(SqlS))

        SqlS = "ALTER TABLE OPE ADD FULPASOPE SMALLDATETIME"
        Datos.Sql(Arregla_Sql(SqlS))

        '*********** Actualiza versión en Tabla VERSION ***************
        MiVersion = V1
        Datos.Sql("UPDATE VERSION SET VER = '" & V1 & "'")
        Abriendo.Text = "Nueva versión " & V1 & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates the DECLA table and then its four-column key, with the key statement chosen by
    ''' SqlServer.
    ''' </summary>
    Public Sub Version_1158_1159()
        Dim V1 As String
        Dim x As Integer

        x = Val(Mid(MiVersion, 3, 4)) + 1
        V1 = Mid(MiVersion, 1, 2) & Format(x, "0000")
        '   GRABO NUEVA VERSION EN LA TABLA

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & V1 & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'RUTINAS PARA ACTUALIZACIÓN
        If Iniciando7 Then On Error Resume Next
        Dim SqlS As String
        ' IMPDECLA is given no precision here: Arregla_Sql makes it DECIMAL(19,6) on SQL Server,
        ' like the other amount columns, so amounts keep their decimals. Running this again fails
        ' because the table already exists.
        SqlS = "CREATE TABLE DECLA ( " &
                    "MODDECLA VARCHAR(5) NOT NULL , " &
                    " EJEDECLA CHAR(4) NOT NULL , " &
                    " PERDECLA VARCHAR(3) NOT NULL , " &
                    " CASDECLA VARCHAR(5) NOT NULL , " &
                    " IMPDECLA DECIMAL , " &
                    "OBSDECLA VARCHAR(150) " &
                    " )"

        ' The CREATE TABLE text goes through Arregla_Sql, while the key statements below are sent
        ' exactly as written, with bracketed names.
        Datos.Sql(Arregla_Sql(SqlS))

        ' On SQL Server the key is a clustered primary key added WITH NOCHECK. Elsewhere a unique
        ' index on the same columns keeps the same rule: one row per combination of MODDECLA,
        ' EJEDECLA, PERDECLA and CASDECLA.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [DECLA] WITH NOCHECK ADD CONSTRAINT [I_DECLA] PRIMARY KEY CLUSTERED ([MODDECLA],[EJEDECLA],[PERDECLA],[CASDECLA]) ON [PRIMARY]")
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_DECLA] ON [DECLA]([MODDECLA],[EJEDECLA],[PERDECLA],[CASDECLA])")
        End If
        '*********** Actualiza versión en Tabla VERSION ***************
        MiVersion = V1
        ' The new version is stored only after both the table and its key statement have run.
        Datos.Sql("UPDATE VERSION SET VER = '" & V1 & "'")
        Abriendo.Text = "Nueva versión " & V1 & " actualizada"
        Application.DoEvents()

    End Sub

#End Region

End Class
