' Five schema-upgrade steps on the startup form, each moving the database one version forward,
' from 403 up to 408. Every step follows the same sequence: it derives the target version from
' MiVersion and marks the VERSION row with an "X" prefix. It then logs and shows progress on the
' Abriendo label and runs its ALTER TABLE or INSERT statements through Sql, mostly after
' Arregla_Sql. Last, it advances MiVersion and writes the plain new version. The number written
' comes from MiVersion, not from the method name, so a step must run only when MiVersion holds its
' source version.
Imports System.Drawing.Printing
Imports System.Security.Cryptography.X509Certificates
Imports Prinerex.UCSearchControl
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Management
Imports Microsoft.VisualBasic.CallType
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports EpelOcx

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "


#End Region

    ''' <summary>
    ''' Adds three digit-count rows to PAR and twenty PVTnnMODE decimal columns to MODE, using a
    ''' different column definition for SQL Server than for other engines.
    ''' </summary>
    Public Sub Version_407_408()
        Dim Version_Nueva As String
        ' Takes characters 3 to 5 of MiVersion and adds one. For example, "04407" gives Mid =
        ' "407" and Suma = 408. Val reads only the leading numeric part, so a non-numeric middle
        ' gives 0 and Suma becomes 1.
        Dim Suma As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)

        ' Keeps the first two characters and zero-pads the counter to three digits: "04" & "408"
        ' gives "04408". A counter above 999 would produce four digits and lengthen the version
        ' string.
        Version_Nueva = Mid(MiVersion, 1, 2) & Strings.Format(Suma, "000")
        ' Stores the old version with an "X" prefix before any change is made. Only the final
        ' UPDATE replaces it, so a run that stops partway leaves VER starting with "X".
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Version_Nueva & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version_Nueva & ". Espere..."
        ' The wait cursor and DoEvents let the label and cursor repaint before the long run of
        ' statements starts.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' When Iniciando7 is set, any failing statement below is skipped, for example a column or
        ' PAR key that already exists, and the step still reaches the final version write. When it
        ' is not set, the first error leaves the method with VERSION still marked "X" and
        ' MiVersion unchanged.
        If Iniciando7 Then On Error Resume Next
        '--------------------------------------------------------------------------------------------------------------------
        'MODIFICACIONES
        '--------------------------------------------------------------------------------------------------------------------
        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('TYCMAXMOD','XTODOS','5','Dígitos para el Modelo')")
        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('TYCMAXCOL','XTODOS','3','Dígitos para el Color')")
        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('TYCMAXTAL','XTODOS','2','Dígitos para la Talla')")

        Dim Consulta As String

        ' On SQL Server the columns are added NOT NULL with DEFAULT 0. On other engines the
        ' statement has neither clause, so the new columns carry no default.
        If SqlServer Then
            Consulta = "ALTER TABLE MODE ADD PVT01MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT02MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT03MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT04MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT05MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT06MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT07MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT08MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT09MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            ' Columns run from PVT01MODE to PVT20MODE in both branches. Adding or renaming one
            ' means changing both branches the same way.
            Consulta = "ALTER TABLE MODE ADD PVT10MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT11MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT12MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT13MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT14MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT15MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT16MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT17MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT18MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT19MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT20MODE DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Consulta))
        Else
            ' Plain "DECIMAL" columns are sent through Arregla_Sql just like the SQL Server ones.
            Consulta = "ALTER TABLE MODE ADD PVT01MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT02MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT03MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT04MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT05MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT06MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT07MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT08MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT09MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT10MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT11MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT12MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT13MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT14MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT15MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT16MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT17MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT18MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT19MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
            Consulta = "ALTER TABLE MODE ADD PVT20MODE DECIMAL"
            Sql(Arregla_Sql(Consulta))
        End If

        '--------------------------------------------------------------------------------------------------------------------
        MiVersion = Version_Nueva
        ' Writes the new version without the "X", which clears the in-progress mark. MiVersion was
        ' updated just before this, so the next step starts from the new value.
        Sql("UPDATE VERSION SET VER = '" & Version_Nueva & "'")
        Abriendo.Text = "Nueva versión " & Version_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the DIX/DIY/DIZ columns to DF1, but only when Haz_Susti_Tablas is set and
    ''' Se_Sustituye_Tabla("ARA") returns True. This is the opposite condition from Version_403_404.
    ''' If both flags give the same answer in both steps, DF1 receives these columns exactly once.
    ''' </summary>
    Public Sub Version_406_407()
        Dim Version_Nueva As String
        Dim Suma As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)

        Version_Nueva = Mid(MiVersion, 1, 2) & Strings.Format(Suma, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Version_Nueva & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        '--------------------------------------------------------------------------------------------------------------------
        'MODIFICACIONES
        '--------------------------------------------------------------------------------------------------------------------
        Dim Consulta As String

        'Sustituimos la tabla de dígitos por ARA:
        If Haz_Susti_Tablas Then
            ' Both checks must pass. If either one is False, this step changes only the version.
            If Se_Sustituye_Tabla("ARA") Then
                If SqlServer Then
                    ' These columns have DEFAULT 0 but no NOT NULL, unlike the MODE columns. As
                    ' written, SQL Server leaves existing rows NULL when adding a nullable column
                    ' with a default without WITH VALUES.
                    Consulta = "ALTER TABLE DF1 ADD DIXDF1 DECIMAL DEFAULT 0"
                    Sql(Arregla_Sql(Consulta))
                    Consulta = "ALTER TABLE DF1 ADD DIYDF1 DECIMAL DEFAULT 0"
                    Sql(Arregla_Sql(Consulta))
                    Consulta = "ALTER TABLE DF1 ADD DIZDF1 DECIMAL DEFAULT 0"
                    Sql(Arregla_Sql(Consulta))
                Else
                    ' The non-SQL-Server form has no default, matching the pattern used for MODE.
                    Consulta = "ALTER TABLE DF1 ADD DIXDF1 DECIMAL"
                    Sql(Arregla_Sql(Consulta))
                    Consulta = "ALTER TABLE DF1 ADD DIYDF1 DECIMAL"
                    Sql(Arregla_Sql(Consulta))
                    Consulta = "ALTER TABLE DF1 ADD DIZDF1 DECIMAL"
                    Sql(Arregla_Sql(Consulta))
                End If
            End If
        End If
        '--------------------------------------------------------------------------------------------------------------------
        MiVersion = Version_Nueva
        Sql("UPDATE VERSION SET VER = '" & Version_Nueva & "'")
        Abriendo.Text = "Nueva versión " & Version_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds one column, PROCCO VARCHAR(25), to CCO. The same statement is used for every engine.
    ''' </summary>
    Public Sub Version_405_406()
        Dim Version_Nueva As String
        Dim Suma As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)

        Version_Nueva = Mid(MiVersion, 1, 2) & Strings.Format(Suma, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Version_Nueva & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        '--------------------------------------------------------------------------------------------------------------------
        'MODIFICACIONES
        '--------------------------------------------------------------------------------------------------------------------
        Sql(Arregla_Sql("ALTER TABLE CCO ADD PROCCO VARCHAR(25)"))
        '--------------------------------------------------------------------------------------------------------------------
        MiVersion = Version_Nueva
        ' With Iniciando7 set, a failed ALTER is skipped and the version still advances, so the
        ' step is never retried for this database.
        Sql("UPDATE VERSION SET VER = '" & Version_Nueva & "'")
        Abriendo.Text = "Nueva versión " & Version_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds six character columns to CCO. Each is sent separately, so with errors suppressed, one
    ''' failing column does not stop the rest.
    ''' </summary>
    Public Sub Version_404_405()
        Dim Version_Nueva As String
        Dim Suma As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)

        Version_Nueva = Mid(MiVersion, 1, 2) & Strings.Format(Suma, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Version_Nueva & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        '--------------------------------------------------------------------------------------------------------------------
        'MODIFICACIONES
        '--------------------------------------------------------------------------------------------------------------------

        Sql(Arregla_Sql("ALTER TABLE CCO ADD DIRCCO VARCHAR(50)"))
        ' Sizes are fixed per column: 50 and 35 for the first two, CHAR(8) here, and 15 for each
        ' of the three that follow.
        Sql(Arregla_Sql("ALTER TABLE CCO ADD POBCCO VARCHAR(35)"))
        Sql(Arregla_Sql("ALTER TABLE CCO ADD CPOCCO CHAR(8)"))
        Sql(Arregla_Sql("ALTER TABLE CCO ADD TELCCO VARCHAR(15)"))
        Sql(Arregla_Sql("ALTER TABLE CCO ADD TE1CCO VARCHAR(15)"))
        Sql(Arregla_Sql("ALTER TABLE CCO ADD TEXCCO VARCHAR(15)"))

        '--------------------------------------------------------------------------------------------------------------------
        MiVersion = Version_Nueva
        Sql("UPDATE VERSION SET VER = '" & Version_Nueva & "'")
        Abriendo.Text = "Nueva versión " & Version_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds DIX/DIY/DIZ columns to both ARA and DF1, unless the ARA table substitution applies. In
    ''' that case nothing is added here, and DF1 gets its columns later in Version_406_407.
    ''' </summary>
    Public Sub Version_403_404()
        Dim Version_Nueva As String
        Dim Suma As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)

        Version_Nueva = Mid(MiVersion, 1, 2) & Strings.Format(Suma, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Version_Nueva & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        '--------------------------------------------------------------------------------------------------------------------
        'MODIFICACIONES
        '--------------------------------------------------------------------------------------------------------------------
        Dim Consulta As String

        'Sustituimos la tabla de dígitos por ARA:
        Dim Hay_Que_Actualizarlo As Boolean = True
        ' Hay_Que_Actualizarlo starts True and becomes False only when Haz_Susti_Tablas is set and
        ' Se_Sustituye_Tabla("ARA") also returns True.
        If Haz_Susti_Tablas Then
            ' Se_Sustituye_Tabla is evaluated only when Haz_Susti_Tablas is True, because the If
            ' statements are nested.
            If Se_Sustituye_Tabla("ARA") Then
                Hay_Que_Actualizarlo = False
            End If
        End If
        ' When the flag stays True, six columns are added: three on ARA and three on DF1, always
        ' as a pair of tables.
        If Hay_Que_Actualizarlo Then
            If SqlServer Then
                ' As in Version_406_407, the SQL Server columns get DEFAULT 0 without NOT NULL.
                Consulta = "ALTER TABLE ARA ADD DIXARA DECIMAL DEFAULT 0"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE ARA ADD DIYARA DECIMAL DEFAULT 0"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE ARA ADD DIZARA DECIMAL DEFAULT 0"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE DF1 ADD DIXDF1 DECIMAL DEFAULT 0"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE DF1 ADD DIYDF1 DECIMAL DEFAULT 0"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE DF1 ADD DIZDF1 DECIMAL DEFAULT 0"
                Sql(Arregla_Sql(Consulta))
            Else
                ' The other engines get bare DECIMAL columns on both tables.
                Consulta = "ALTER TABLE ARA ADD DIXARA DECIMAL"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE ARA ADD DIYARA DECIMAL"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE ARA ADD DIZARA DECIMAL"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE DF1 ADD DIXDF1 DECIMAL"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE DF1 ADD DIYDF1 DECIMAL"
                Sql(Arregla_Sql(Consulta))
                Consulta = "ALTER TABLE DF1 ADD DIZDF1 DECIMAL"
                Sql(Arregla_Sql(Consulta))
            End If
        End If
        '--------------------------------------------------------------------------------------------------------------------
        MiVersion = Version_Nueva
        ' The version is written even if some ALTERs above were skipped under Iniciando7. The row
        ' then shows the new version although some of its columns may be missing.
        Sql("UPDATE VERSION SET VER = '" & Version_Nueva & "'")
        Abriendo.Text = "Nueva versión " & Version_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

End Class
