' Upgrades the database schema one version step at a time, one Sub per step from 316→317 up to
' 323→324, as part of the FR_INICIO form. Each Sub derives the next version from the shared
' MiVersion, stamps the VERSION table with an "X"-prefixed marker, reports progress through Depura
' and the Abriendo label, and runs its DDL/DML through Sql. At the end it stores the new version
' without the marker and assigns it back to MiVersion. Each step reads MiVersion as left by the
' previous one, so the steps must run in ascending order. When Iniciando7 is set, statement
' failures inside a step are skipped and the step still records the new version.
Imports System.ServiceProcess
Imports System.Security.Cryptography
Imports System.Management
Imports System.Net.Mail
Imports Microsoft.PointOfService
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports MimeKit
Imports MailKit.Net.Smtp
Imports MailKit
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports Prinerex.Comun_Publico

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates table M06 with a three-column key and twelve numbered columns for each of the UC and
    ''' IC prefixes, then enforces key uniqueness in the way that suits the connected engine.
    ''' </summary>
    Sub Version_323_324()
        Dim MiSql As String
        'Version_323_324
        Dim NewVer As String

        ' Takes characters 3–5 of MiVersion, adds one and pads to three digits. For example, "323"
        ' in that position becomes 324 and is formatted as "324". A value of 999 yields "1000",
        ' which is four digits and lengthens the version string. A missing or non-numeric part
        ' gives Val = 0, so the result is "001".
        NewVer = Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
        ' Keeps the first two characters of the current version unchanged and appends the
        ' incremented number.
        NewVer = Mid(MiVersion, 1, 2) & NewVer

        ' Stores the current version with an "X" prefix before any change is made. If the step
        ' stops before the final UPDATE, VERSION is left holding the prefixed value rather than a
        ' plain version number.
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Sql(MiSql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint so the label text and wait cursor are visible before the
        ' long-running statements start.
        Application.DoEvents()
        ' From here on, when Iniciando7 is true, a failing statement (for example a table that
        ' already exists) is skipped and execution continues. The final version UPDATE therefore
        ' still runs. When Iniciando7 is false, errors are not suppressed by this Sub.
        If Iniciando7 Then On Error Resume Next

        MiSql = "CREATE TABLE M06 ( " &
            "PROM06 INTEGER NOT NULL , " &
            " ANOM06 INTEGER NOT NULL , " &
            " ARTM06 CHAR(15) NOT NULL , " &
            " UC01M06 DECIMAL, " &
            " UC02M06 DECIMAL, " &
            " UC03M06 DECIMAL, " &
            " UC04M06 DECIMAL, " &
            " UC05M06 DECIMAL, " &
            " UC06M06 DECIMAL, " &
            " UC07M06 DECIMAL, " &
            " UC08M06 DECIMAL, " &
            " UC09M06 DECIMAL, " &
            " UC10M06 DECIMAL, " &
            " UC11M06 DECIMAL, " &
            " UC12M06 DECIMAL, " &
            " IC01M06 DECIMAL, " &
            " IC02M06 DECIMAL, " &
            " IC03M06 DECIMAL, " &
            " IC04M06 DECIMAL, " &
            " IC05M06 DECIMAL, " &
            " IC06M06 DECIMAL, " &
            " IC07M06 DECIMAL, " &
            " IC08M06 DECIMAL, " &
            " IC09M06 DECIMAL, " &
            " IC10M06 DECIMAL, " &
            " IC11M06 DECIMAL, " &
            " IC12M06 DECIMAL )  "

        ' The CREATE TABLE text passes through Arregla_Sql before execution. The key and index
        ' statements below are sent to Sql as written, with bracketed identifiers.
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' On SQL Server the key becomes a clustered primary key added WITH NOCHECK. Otherwise a
        ' unique index on the same three columns gives the same uniqueness rule.
        If SqlServer Then
            MiSql = "ALTER TABLE [M06] WITH NOCHECK ADD CONSTRAINT [I_M06] PRIMARY KEY CLUSTERED ([PROM06],[ANOM06],[ARTM06]) ON [PRIMARY]"
            Sql(MiSql)
        Else
            MiSql = "CREATE UNIQUE INDEX [I_M06] ON [M06]([PROM06],[ANOM06],[ARTM06])"
            Sql(MiSql)
        End If


        ' MiVersion is advanced only after every statement of the step has been attempted. The
        ' next step then computes its own NewVer from this value.
        MiVersion = NewVer
        ' Writes the new version without the "X" marker, which closes the in-progress state set at
        ' the start.
        MiSql = "UPDATE VERSION SET VER = '" & MiVersion & "'"

        Sql(MiSql)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a one-character flag column to BCO and fills it for all existing rows.
    ''' </summary>
    Sub Version_322_323()
        Dim MiSql As String
        'Version_322_323
        Dim NewVer As String

        NewVer = Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
        NewVer = Mid(MiVersion, 1, 2) & NewVer

        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Sql(MiSql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The new column is added via Arregla_Sql. The UPDATE statements below are run as written.
        MiSql = "ALTER TABLE BCO ADD RDEVBCO CHAR(1)"

        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' Sets every row to 'S' first so that no existing row is left empty.
        MiSql = "UPDATE BCO SET RDEVBCO = 'S'"
        Sql(MiSql)

        ' Runs after the blanket 'S' update and overrides it for the four listed codes. For
        ' example, a row with CODBCO = 'TAR' ends as 'N', while any other code stays 'S'. Swapping
        ' the two UPDATEs would leave every row 'S'.
        MiSql = "UPDATE BCO SET RDEVBCO = 'N' WHERE CODBCO = 'C' OR CODBCO = 'TAR' OR CODBCO = 'VAL' OR CODBCO = 'COM' "
        Sql(MiSql)

        MiVersion = NewVer
        MiSql = "UPDATE VERSION SET VER = '" & MiVersion & "'"

        Sql(MiSql)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates tables HCLI and HPRO with the same column layout, then adds a flag column and an
    ''' image column to each of CAP and CFP.
    ''' </summary>
    Sub Version_321_322()
        Dim MiSql As String
        'Version_321_322
        Dim NewVer As String

        NewVer = Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
        NewVer = Mid(MiVersion, 1, 2) & NewVer

        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Sql(MiSql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Each HCLI row is identified by the pair (CLIHCLI, LINHCLI), so a line number may repeat
        ' only under a different CLIHCLI value.
        MiSql = "CREATE TABLE HCLI ( CLIHCLI INTEGER NOT NULL , " & _
                          " LINHCLI INTEGER NOT NULL , " & _
                          " FECHCLI DATETIME NOT NULL , " & _
                          " HORHCLI DECIMAL, " & _
                          " USUHCLI CHAR(10) NOT NULL, " & _
                          " ARTHCLI CHAR(15) NOT NULL, " & _
                          " CLVHCLI CHAR(2) NOT NULL, " & _
                          " OBSHCLI MEMO )  "

        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' Same engine split as for M06: a clustered primary key on SQL Server, a unique index
        ' otherwise.
        If SqlServer Then
            MiSql = "ALTER TABLE [HCLI] WITH NOCHECK ADD CONSTRAINT [I_HCLI] PRIMARY KEY CLUSTERED ([CLIHCLI],[LINHCLI]) ON [PRIMARY]"
            Sql(MiSql)
        Else
            MiSql = "CREATE UNIQUE INDEX [I_HCLI] ON [HCLI]([CLIHCLI],[LINHCLI])"
            Sql(MiSql)
        End If

        ' HPRO mirrors HCLI column for column, with PRO/HPRO names in place of CLI/HCLI. It is
        ' keyed by (PROHPRO, LINHPRO).
        MiSql = "CREATE TABLE HPRO ( PROHPRO INTEGER NOT NULL , " & _
                          " LINHPRO INTEGER NOT NULL , " & _
                          " FECHPRO DATETIME NOT NULL , " & _
                          " HORHPRO DECIMAL, " & _
                          " USUHPRO CHAR(10) NOT NULL, " & _
                          " ARTHPRO CHAR(15) NOT NULL, " & _
                          " CLVHPRO CHAR(2) NOT NULL, " & _
                          " OBSHPRO MEMO )  "

        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        If SqlServer Then
            MiSql = "ALTER TABLE [HPRO] WITH NOCHECK ADD CONSTRAINT [I_HPRO] PRIMARY KEY CLUSTERED ([PROHPRO],[LINHPRO]) ON [PRIMARY]"
            Sql(MiSql)
        Else
            MiSql = "CREATE UNIQUE INDEX [I_HPRO] ON [HPRO]([PROHPRO],[LINHPRO])"
            Sql(MiSql)
        End If

        MiSql = "ALTER TABLE CAP ADD ISNCAP CHAR(1)"

        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' The binary column type is chosen per engine: IMAGE on SQL Server and OLEOBJECT
        ' otherwise. Each branch still passes through Arregla_Sql.
        If SqlServer Then
            MiSql = "ALTER TABLE CAP ADD IMACAP IMAGE"
            MiSql = Arregla_Sql(MiSql)
            Sql(MiSql)
        Else
            MiSql = "ALTER TABLE CAP ADD IMACAP OLEOBJECT"
            MiSql = Arregla_Sql(MiSql)
            Sql(MiSql)
        End If

        MiSql = "ALTER TABLE CFP ADD ISNCFP CHAR(1)"

        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' Same per-engine choice of binary type as for CAP.
        If SqlServer Then
            MiSql = "ALTER TABLE CFP ADD IMACFP IMAGE"
            MiSql = Arregla_Sql(MiSql)
            Sql(MiSql)
        Else
            MiSql = "ALTER TABLE CFP ADD IMACFP OLEOBJECT"
            MiSql = Arregla_Sql(MiSql)
            Sql(MiSql)
        End If

        MiVersion = NewVer
        MiSql = "UPDATE VERSION SET VER = '" & MiVersion & "'"

        Sql(MiSql)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds integer, memo, decimal, character and date columns across CAS, FAUCAS, AFC, AFP, OPE,
    ''' CLI and CPC. Every statement is adjusted by Arregla_Sql.
    ''' </summary>
    Sub Version_320_321()
        Dim MiSql As String
        'Version_320_321
        Dim NewVer As String

        NewVer = Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
        NewVer = Mid(MiVersion, 1, 2) & NewVer

        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Sql(MiSql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' CAS and FAUCAS receive the same two column names, ASIORDCAS and NUMORDCAS, so both
        ' tables end with matching columns.
        MiSql = "ALTER TABLE CAS ADD ASIORDCAS INT"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        MiSql = "ALTER TABLE FAUCAS ADD ASIORDCAS INT"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        MiSql = "ALTER TABLE CAS ADD NUMORDCAS INT"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        MiSql = "ALTER TABLE FAUCAS ADD NUMORDCAS INT"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)


        MiSql = "ALTER TABLE AFC ADD OBSAFC MEMO"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        MiSql = "ALTER TABLE AFP ADD OBSAFP MEMO"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' Adds a decimal column paired with a ten-character column on OPE.
        MiSql = "ALTER TABLE OPE ADD IN6OPE DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE OPE ADD CN6OPE CHAR(10)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' Adds four VARCHAR(10) columns to CLI in two pairs.
        MiSql = "ALTER TABLE CLI ADD FCRCCLI VARCHAR(10)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CLI ADD FCPCCLI VARCHAR(10)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        MiSql = "ALTER TABLE CLI ADD FCACCLI VARCHAR(10)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CLI ADD FCFCCLI VARCHAR(10)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' Adds a one-character column, a date column and a ten-character column to CPC.
        MiSql = "ALTER TABLE CPC ADD IMSONCPC CHAR(1)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CPC ADD IMFECCPC DATETIME"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CPC ADD IMUSUCPC CHAR(10)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)


        MiVersion = NewVer
        MiSql = "UPDATE VERSION SET VER = '" & MiVersion & "'"

        Sql(MiSql)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates table M05 with the same layout as M06 but using UV/IV column prefixes. It is keyed
    ''' by CLIM05 instead of a PRO column, together with year and article columns.
    ''' </summary>
    Sub Version_319_320()
        Dim MiSql As String
        'Version_319_320
        Dim NewVer As String

        NewVer = Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
        NewVer = Mid(MiVersion, 1, 2) & NewVer

        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Sql(MiSql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Twelve numbered UV columns are followed by twelve numbered IV columns. Only the three
        ' key columns are NOT NULL.
        MiSql = "CREATE TABLE M05 ( CLIM05 INTEGER NOT NULL , " & _
                          " ANOM05 INTEGER NOT NULL , " & _
                          " ARTM05 CHAR(15) NOT NULL , " & _
                          " UV01M05 DECIMAL, " & _
                          " UV02M05 DECIMAL, " & _
                          " UV03M05 DECIMAL, " & _
                          " UV04M05 DECIMAL, " & _
                          " UV05M05 DECIMAL, " & _
                          " UV06M05 DECIMAL, " & _
                          " UV07M05 DECIMAL, " & _
                          " UV08M05 DECIMAL, " & _
                          " UV09M05 DECIMAL, " & _
                          " UV10M05 DECIMAL, " & _
                          " UV11M05 DECIMAL, " & _
                          " UV12M05 DECIMAL, " & _
                          " IV01M05 DECIMAL, " & _
                          " IV02M05 DECIMAL, " & _
                          " IV03M05 DECIMAL, " & _
                          " IV04M05 DECIMAL, " & _
                          " IV05M05 DECIMAL, " & _
                          " IV06M05 DECIMAL, " & _
                          " IV07M05 DECIMAL, " & _
                          " IV08M05 DECIMAL, " & _
                          " IV09M05 DECIMAL, " & _
                          " IV10M05 DECIMAL, " & _
                          " IV11M05 DECIMAL, " & _
                          " IV12M05 DECIMAL )  "

        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' Same engine split as for the other new tables: a clustered primary key on SQL Server, a
        ' unique index on the same columns otherwise.
        If SqlServer Then
            MiSql = "ALTER TABLE [M05] WITH NOCHECK ADD CONSTRAINT [I_M05] PRIMARY KEY CLUSTERED ([CLIM05],[ANOM05],[ARTM05]) ON [PRIMARY]"
            Sql(MiSql)
        Else
            MiSql = "CREATE UNIQUE INDEX [I_M05] ON [M05]([CLIM05],[ANOM05],[ARTM05])"
            Sql(MiSql)
        End If

        MiVersion = NewVer
        MiSql = "UPDATE VERSION SET VER = '" & MiVersion & "'"

        Sql(MiSql)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a decimal PAB column to each of CRP, CPP, CAP and CFP, with the column name built from
    ''' the table name.
    ''' </summary>
    Sub Version_318_319()
        Dim MiSql As String
        'Version_318_319
        Dim NewVer As String

        NewVer = Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
        NewVer = Mid(MiVersion, 1, 2) & NewVer

        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Sql(MiSql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE CRP ADD PABCRP DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CPP ADD PABCPP DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CAP ADD PABCAP DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CFP ADD PABCFP DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        MiVersion = NewVer
        MiSql = "UPDATE VERSION SET VER = '" & MiVersion & "'"

        Sql(MiSql)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a decimal PAB column to each of CRC, CPC, CAC and CFC, following the same naming
    ''' pattern as the next step.
    ''' </summary>
    Sub Version_317_318()
        Dim MiSql As String
        'Version_317_318
        Dim NewVer As String

        NewVer = Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
        NewVer = Mid(MiVersion, 1, 2) & NewVer

        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Sql(MiSql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE CRC ADD PABCRC DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CPC ADD PABCPC DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CAC ADD PABCAC DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)
        MiSql = "ALTER TABLE CFC ADD PABCFC DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        MiVersion = NewVer
        MiSql = "UPDATE VERSION SET VER = '" & MiVersion & "'"

        Sql(MiSql)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Inserts two rows into CFGSEM and adds a one-character column to AGV.
    ''' </summary>
    Sub Version_316_317()
        Dim MiSql As String
        'Version_316_317
        Dim NewVer As String

        NewVer = Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
        NewVer = Mid(MiVersion, 1, 2) & NewVer

        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Sql(MiSql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The stored query text doubles its inner quotes ('' X '') so that the saved value
        ' contains 'X'. The vbTab pieces only add whitespace between VALUES items. These INSERTs
        ' are not passed through Arregla_Sql, and the stored query is saved as text, not executed
        ' here.
        MiSql = "INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) " & _
                "VALUES ('PEDCLIRET',  " & _
                "  'PEDIDOS PENDIENTES MÁS DE X DÍAS', " & _
                "    'SELECT COUNT(*) FROM CPC WHERE ESTCPC < ''X'' AND DATEDIFF(DAY,FECCPC,GETDATE()) > 30'," & _
                vbTab & "    '5'," & _
                vbTab & "'100'," & _
                vbTab & "'(FUN-ABRE-PANTA=M-CPC|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCPC|<X)(FUN-ASIGNACION=FECCPC|<(FUN-CALC-FECHA=!HOY|-|30))(BOT-HER-ACE))'," & _
                vbTab & "                                        'Pedidos retraso')"
        Sql(MiSql)

        ' Same shape as the previous row, for CAR with a 60-day limit on FEVCAR. The number 60
        ' appears in both the query and the action text.
        MiSql = "INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) " & _
                "VALUES ('COBROSRET',  " & _
                "  'COBROS PENDIENTES MÁS DE X DÍAS', " & _
                "     'SELECT COUNT(*) FROM CAR WHERE ESTCAR < ''X'' AND DATEDIFF(DAY,FEVCAR,GETDATE()) > 60'," & _
                vbTab & "    '5'," & _
                vbTab & "'100'," & _
                vbTab & "'(FUN-ABRE-PANTA=M-CAR|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCAR|<X)(FUN-ASIGNACION=FEVCAR|<(FUN-CALC-FECHA=!HOY|-|60))(BOT-HER-ACE))'," & _
                vbTab & "                                        'Cobros retraso')"
        Sql(MiSql)

        ' Runs after the two INSERTs. When Iniciando7 is set, a failed INSERT does not stop this
        ' column from being added.
        MiSql = "ALTER TABLE AGV ADD TVIAGV CHAR(1)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql)

        ' The version is recorded as advanced even if some statements above were skipped under the
        ' error suppression.
        MiVersion = NewVer
        MiSql = "UPDATE VERSION SET VER = '" & MiVersion & "'"

        Sql(MiSql)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"

        Application.DoEvents()

    End Sub

End Class
