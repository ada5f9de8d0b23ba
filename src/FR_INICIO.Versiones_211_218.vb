' Seven methods on the startup form each move the database schema forward by one version step, and
' all of them follow the same sequence. Each derives the next version string from the shared
' MiVersion field and stores an X-prefixed copy of the current version in the VERSION table. It
' then shows progress on the Abriendo label and runs its schema and data statements through Sql.
' Finally it writes the new version to both MiVersion and VERSION. Because each method reads
' MiVersion and then replaces it, running them one after another advances the stored version one
' step per call.
Imports Prinerex.Publicos
Imports Prinerex.PublicasDB
Imports System.Math

Imports Microsoft.PointOfService
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports SigPlusNET.SigPlusNET

Imports MailKit
Imports MailKit.Net.Smtp
Imports MimeKit

Imports Prinerex.Comun_Publico

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Widens name, address and description columns on the FAU-prefixed tables to VARCHAR; the
    ''' other methods here use CHAR for this.
    ''' </summary>
    Public Sub Version_217_218()
        Dim MiNuevaVersion As String

        ' Takes characters 3 to 5 of MiVersion and adds one. For example, "AB217" gives 218. If
        ' those characters are not numeric, Val returns 0, so the result is 1.
        Dim NumberAsString As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters and pads the number to three digits, so "AB217" becomes
        ' "AB218" and a result of 1 gives "AB001". A value of 1000 is not truncated, so the string
        ' grows by one character.
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NumberAsString, "000")
        ' Stores the old version with an X in front before any change is made. The stored value
        ' keeps that prefix until the final UPDATE below succeeds.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        ' Pumps pending window messages so the label text and wait cursor are painted before the
        ' long SQL calls block the UI thread.
        Application.DoEvents()
        ' Only when Iniciando7 is True does a failing statement get skipped and the next one run.
        ' Otherwise an error leaves the method before the new version is written.
        If Iniciando7 Then On Error Resume Next

        ' All DDL passes through Arregla_Sql before Sql, while plain UPDATE, INSERT and CREATE
        ' INDEX statements are sent unchanged.
        Sql(Arregla_Sql("ALTER TABLE FAUDAS ALTER COLUMN AMPDAS VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUCLI ALTER COLUMN RZSCLI VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUCLI ALTER COLUMN NOMCLI VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUCLI ALTER COLUMN DIRCLI VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUDIE ALTER COLUMN DIEDIE VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUDIE ALTER COLUMN DESDIE VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUDAS ALTER COLUMN NOMDAS VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUPRO ALTER COLUMN RZSPRO VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUPRO ALTER COLUMN NOMPRO VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUPRO ALTER COLUMN DIRPRO VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUDIP ALTER COLUMN DIEDIP VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAUDIP ALTER COLUMN DESDIP VARCHAR(50)"), "", False, True)

        ' Updating MiVersion here is what lets the next of these methods compute the following
        ' version number.
        MiVersion = MiNuevaVersion
        ' The version is only replaced, without the X prefix, once every earlier statement has run
        ' or been skipped.
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the CPL table and adds quantity, code, box, three dimension, volume and two
    ''' weight-style columns to DPL, then widens REFDPL.
    ''' </summary>
    Public Sub Version_216_217()
        Dim MiNuevaVersion As String

        Dim NumberAsString As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NumberAsString, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("CREATE TABLE CPL ( DOCCPL CHAR(3),  TIPCPL CHAR(1),  NUMCPL INT,  MODCPL CHAR(1),  TXTCPL MEMO )  "), "", False, True)
        ' The unique index makes the database reject a second CPL row with the same DOCCPL, TIPCPL
        ' and NUMCPL.
        Sql("CREATE UNIQUE INDEX [I_CPL] ON [CPL]([DOCCPL],[TIPCPL],[NUMCPL])", "", False, True)

        ' The new DPL columns are not given values, so existing rows keep whatever the database
        ' assigns to a freshly added column.
        Sql(Arregla_Sql("ALTER TABLE DPL ADD CANDPL DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ADD CODDPL CHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ADD CAJDPL INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ADD DIXDPL DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ADD DIYDPL DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ADD DIZDPL DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ADD MT3DPL DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ADD PENDPL DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ADD PEBDPL DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPL ALTER COLUMN REFDPL CHAR(65)"), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_215_216()
        Dim MiNuevaVersion As String

        Dim NumberAsString As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NumberAsString, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Adds one decimal column to CLI and then fills it in the next statement.
        Sql(Arregla_Sql("ALTER TABLE CLI ADD DC1CLI DECIMAL"), "", False, True)
        ' Sets the new column to zero on every existing row so existing clients start at zero
        ' rather than with an empty value.
        Sql("UPDATE CLI SET DC1CLI = 0", "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a column to DIE and widens the AMP columns on DAS and CA1 to 35 characters.
    ''' </summary>
    Public Sub Version_214_215()
        Dim MiNuevaVersion As String

        Dim NumberAsString As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NumberAsString, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DIE ADD BCEDIE CHAR(30)"), "", False, True)

        ' This matches the 35-character width that Version_217_218 later applies to AMPDAS on
        ' FAUDAS.
        Sql(Arregla_Sql("ALTER TABLE DAS ALTER COLUMN AMPDAS CHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CA1 ALTER COLUMN AMPCA1 CHAR(35)"), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds two CLI columns and three CRC columns. Every new decimal or integer column is zeroed
    ''' straight after it is added, while FEPVCRC is left unset.
    ''' </summary>
    Public Sub Version_213_214()
        Dim MiNuevaVersion As String

        Dim NumberAsString As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NumberAsString, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CLI ADD IM2FPACLI DECIMAL"), "", False, True)
        Sql("UPDATE CLI SET IM2FPACLI = 0", "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ADD CODFP2CLI INT"), "", False, True)
        Sql("UPDATE CLI SET CODFP2CLI = 0", "", False, True)

        ' This date column has no follow-up UPDATE, unlike the decimal columns around it.
        Sql(Arregla_Sql("ALTER TABLE CRC ADD FEPVCRC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CRC ADD HIPVCRC DECIMAL"), "", False, True)
        Sql("UPDATE CRC SET HIPVCRC = 0", "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CRC ADD HFPVCRC DECIMAL"), "", False, True)
        Sql("UPDATE CRC SET HFPVCRC = 0", "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_212_213()
        ' The modal message blocks until it is acknowledged, before the version is marked or any
        ' column is altered.
        MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr &
               "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")

        Dim MiNuevaVersion As String

        Dim NumberAsString As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NumberAsString, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Inserts four XTODOS parameter rows holding account codes. The export and import pairs
        ' use the same two account values in opposite order.
        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('CIVAEXP1','XTODOS','4724000001','Cuenta IVA Exportación')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('CIVAEXP2','XTODOS','4774000001','Cuenta IVA Export. Compensación')", "", False, True)

        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('CIVAIMP1','XTODOS','4774000001','Cuenta IVA Importación')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('CIVAIMP2','XTODOS','4724000001','Cuenta IVA Import. Compensación')", "", False, True)

        ' Widens the same set of name, address and description columns that Version_217_218 later
        ' widens on the FAU-prefixed tables; MAE appears only here.
        Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN RZSCLI CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN NOMCLI CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN DIRCLI CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ALTER COLUMN DIEDIE CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ALTER COLUMN DESDIE CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MAE ALTER COLUMN NOMMAE CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DAS ALTER COLUMN NOMDAS CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ALTER COLUMN RZSPRO CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ALTER COLUMN NOMPRO CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ALTER COLUMN DIRPRO CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIP ALTER COLUMN DIEDIP CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIP ALTER COLUMN DESDIP CHAR(50)"), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds two decimal columns to DMO and leaves them without a value on existing rows.
    ''' </summary>
    Public Sub Version_211_212()
        Dim MiNuevaVersion As String

        Dim NumberAsString As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NumberAsString, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Both columns are added in separate statements, so with errors skipped one can exist
        ' without the other.
        Sql(Arregla_Sql("ALTER TABLE DMO ADD HUMDMO DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DMO ADD TEMDMO DECIMAL"), "", False, True)

        ' The same closing sequence as in every other method here: field first, then table, then
        ' the label.
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

End Class
