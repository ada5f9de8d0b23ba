' Upgrades the database schema one version step at a time, each public Sub moving the stored
' number from one three-digit build to the next by adding columns, a table or an index. Every step
' follows the same pattern: derive the next version from the shared MiVersion string, mark the
' VERSION table with an X-prefixed value, show progress on the Abriendo label, run its DDL through
' Datos.Sql, then store the new number in both MiVersion and VERSION. Each step increments
' whatever MiVersion currently holds, so the steps only produce the versions their names state
' when they are called in ascending order, each after the previous one has finished. SqlServer
' chooses between SQL Server and Access column types or key syntax wherever the two differ.
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Windows.Forms.ListView
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Management
Imports System.Convert
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports CapaNegocio

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a four-character IBA column to the DIE, CAR and CPR tables and advances the version by
    ''' one.
    ''' </summary>
    Public Sub Version_933_934()
        Dim Mi As Integer
        Dim NVersion As String

        ' Characters 3 to 5 of MiVersion are read as the build number and the first two are kept
        ' as a prefix; for example "01933" gives Mi = 934 and NVersion = "01934". A build of 999
        ' would give "1000", making the string one character longer.
        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        ' Until the final UPDATE runs, VERSION holds the old number with an X in front, so a run
        ' that stops partway leaves that marker in the table instead of a completed version.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        ' DoEvents lets the form repaint the label and cursor while the UI thread stays busy with
        ' the schema statements; the wait cursor is not reset within this method.
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' Errors are only resumed past when Iniciando7 is set; otherwise an error raised by a
        ' statement, such as adding a column that already exists, leaves the method before
        ' MiVersion and VERSION are advanced. The handler is installed after the X mark, so errors
        ' in the setup lines above are not covered by it.
        If Iniciando7 Then On Error Resume Next

        Datos.Sql(Arregla_Sql("ALTER TABLE DIE ADD IBADIE CHAR(4)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE CAR ADD IBACAR CHAR(4)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE CPR ADD IBACPR CHAR(4)"), "", False, True)

        ' MiVersion is updated before the VERSION row so that the next step in the chain reads
        ' this step's number as its starting point.
        MiVersion = NVersion
        ' Writing VERSION without the X marks the step complete, and under Resume Next this
        ' happens even if some of the ALTER statements above failed.
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Widens DECCAS, adds the matching seven-character column to COB and PAG, and adds a
    ''' one-character RECCPRO column to PRO.
    ''' </summary>
    Public Sub Version_932_933()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' ALTER COLUMN changes the type of an existing column instead of adding one, so it needs
        ' DECCAS to be present in CAS already.
        Datos.Sql(Arregla_Sql("ALTER TABLE CAS ALTER COLUMN DECCAS CHAR(7)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE COB ADD DECCOB CHAR(7)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE PAG ADD DECPAG CHAR(7)"), "", False, True)

        ' On SQL Server the column is NOT NULL with default 'N', so existing PRO rows receive 'N';
        ' the Access statement adds a nullable column with no default, leaving existing rows NULL.
        If SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE PRO ADD RECCPRO CHAR(1) NOT NULL DEFAULT 'N'"), "", False, True)
        Else
            Datos.Sql(Arregla_Sql("ALTER TABLE PRO ADD RECCPRO CHAR(1)"), "", False, True)
        End If

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds ten-character WEBFRM columns to USU, CLI and AGE, plus a WEBPASAGE column on AGE.
    ''' </summary>
    Public Sub Version_931_932()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Each ALTER is a separate Datos.Sql call, so when errors are resumed a failure on one
        ' table does not stop the columns for the others.
        Datos.Sql(Arregla_Sql("ALTER TABLE USU ADD WEBFRMUSU CHAR(10)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE CLI ADD WEBFRMCLI CHAR(10)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE AGE ADD WEBFRMAGE CHAR(10)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE AGE ADD WEBPASAGE CHAR(10)"), "", False, True)

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a four-character TPVIMPDAC column to DAC; the single statement sits between the same
    ''' header and footer every step uses.
    ''' </summary>
    Public Sub Version_930_931()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql(Arregla_Sql("ALTER TABLE DAC ADD TPVIMPDAC CHAR(4)"), "", False, True)

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds four-character IBA columns to CLI and PRO, the same width later used for DIE, CAR and
    ''' CPR in Version_933_934.
    ''' </summary>
    Public Sub Version_929_930()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql(Arregla_Sql("ALTER TABLE CLI ADD IBACLI CHAR(4)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE PRO ADD IBAPRO CHAR(4)"), "", False, True)

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a second image column and two forty-character columns to ETX, alongside the ISNETX and
    ''' IMAETX columns created by Version_927_928.
    ''' </summary>
    Public Sub Version_928_929()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' IMAGE is the SQL Server binary type and OLEOBJECT its Access counterpart, so the column
        ' is created with whichever type the connected engine accepts.
        If SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE ETX ADD IMA2ETX IMAGE"), "", False, True)
        Else
            Datos.Sql(Arregla_Sql("ALTER TABLE ETX ADD IMA2ETX OLEOBJECT"), "", False, True)
        End If
        Datos.Sql(Arregla_Sql("ALTER TABLE ETX ADD E128AETX VARCHAR(40)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ETX ADD E128BETX VARCHAR(40)"), "", False, True)

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a one-character flag column and an image column to ETX, choosing the image type by
    ''' engine.
    ''' </summary>
    Public Sub Version_927_928()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql(Arregla_Sql("ALTER TABLE ETX ADD ISNETX CHAR(1)"), "", False, True)
        If SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE ETX ADD IMAETX IMAGE"), "", False, True)
        Else
            Datos.Sql(Arregla_Sql("ALTER TABLE ETX ADD IMAETX OLEOBJECT"), "", False, True)
        End If

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub



    ''' <summary>
    ''' Drops the TRATEIEAN column that Version_925_926 added to ETIEAN and adds a TRATETIEAN column
    ''' of the same type.
    ''' </summary>
    Public Sub Version_926_927()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The drop runs before the add and nothing copies the dropped column's contents; if the
        ' drop raises an error while Iniciando7 is unset, the add is never reached.
        Datos.Sql(Arregla_Sql("ALTER TABLE ETIEAN DROP COLUMN TRATEIEAN"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD TRATETIEAN VARCHAR(30)"), "", False, True)

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds thirty-character TRAT columns to ARA and ETIEAN.
    ''' </summary>
    Public Sub Version_925_926()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql(Arregla_Sql("ALTER TABLE ARA ADD TRATARA VARCHAR(30)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD TRATEIEAN VARCHAR(30)"), "", False, True)

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds ten model columns to MODE and four descriptive columns each to ARA and ETIEAN.
    ''' </summary>
    Public Sub Version_924_925()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        '; Campos propios para los modelos.
        Dim I_CAM As Int16
        ' Format(I_CAM, "00") keeps the number at two digits, so the loop issues ten statements,
        ' from "ALTER TABLE MODE ADD C51MODE CHAR(4)" through C60MODE.
        For I_CAM = 51 To 60
            Datos.Sql(Arregla_Sql("ALTER TABLE MODE ADD C" & Format(I_CAM, "00") & "MODE CHAR(4)"), "", False, True)
        Next I_CAM

        '; Traductor.
        Datos.Sql(Arregla_Sql("ALTER TABLE ARA ADD VARARA VARCHAR(30)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ARA ADD CALARA VARCHAR(20)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ARA ADD CATARA VARCHAR(30)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ARA ADD ORIARA VARCHAR(50)"), "", False, True)

        ' ETIEAN receives the same four columns as ARA, with identical widths of 30, 20, 30 and 50
        ' in the same order.
        Datos.Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD VARETIEAN VARCHAR(30)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD CALETIEAN VARCHAR(20)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD CATETIEAN VARCHAR(30)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD ORIETIEAN VARCHAR(50)"), "", False, True)

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds dimension and volume columns to ART, two date columns to CLI, and creates the PUB table
    ''' keyed on code and line.
    ''' </summary>
    Public Sub Version_923_924()
        Dim Mi As Integer
        Dim NVersion As String

        Mi = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) + Format(Mi, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        '; Medidas en el maestro de articulos
        Datos.Sql(Arregla_Sql("ALTER TABLE ART ADD DIXMASART DECIMAL"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ART ADD DIYMASART DECIMAL"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ART ADD DIZMASART DECIMAL"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ART ADD VOLMASART DECIMAL"), "", False, True)
        ' The MAS and INN groups each hold X, Y and Z dimensions plus a volume, all declared as
        ' DECIMAL with no precision, so the engine's default precision and scale apply.
        Datos.Sql(Arregla_Sql("ALTER TABLE ART ADD DIXINNART DECIMAL"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ART ADD DIYINNART DECIMAL"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ART ADD DIZINNART DECIMAL"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE ART ADD VOLINNART DECIMAL"), "", False, True)

        '; Ultima visita y última factura del cliente.
        Datos.Sql(Arregla_Sql("ALTER TABLE CLI ADD ULTVISCLI DATE"), "", False, True)
        ' Both date columns are added as nullable, so existing clients start with no value in
        ' them.
        Datos.Sql(Arregla_Sql("ALTER TABLE CLI ADD ULTFECCLI DATE"), "", False, True)

        '; Tabla de Pubmed
        Datos.Sql(Arregla_Sql("CREATE TABLE PUB ( CODPUB VARCHAR(15) NOT NULL ,  LINPUB INTEGER NOT NULL ,  SEGPUB INTEGER,  TXTPUB TEXT ,  ARTPUB VARCHAR(15) NOT NULL )"), "", False, True)

        ' CODPUB and LINPUB are declared NOT NULL in the CREATE TABLE, which the SQL Server
        ' primary key needs; both branches make the pair (CODPUB, LINPUB) unique under the name
        ' I_PUB.
        If SqlServer Then
            ' This statement and the Access one below are sent as written, with bracketed names,
            ' rather than through Arregla_Sql like the DDL above.
            Datos.Sql("ALTER TABLE [PUB] WITH NOCHECK ADD CONSTRAINT [I_PUB] PRIMARY KEY CLUSTERED ([CODPUB],[LINPUB]) ON [PRIMARY]", "", False, True)
        Else
            ' De esta forma la hace con MS Access. En SQL Server hay que hacerla así.
            Datos.Sql("CREATE UNIQUE INDEX [I_PUB] ON [PUB]([CODPUB],[LINPUB])", "", False, True)
        End If

        MiVersion = NVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
