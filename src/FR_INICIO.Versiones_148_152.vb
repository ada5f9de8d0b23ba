' Schema upgrade steps for the database, each of which moves the stored version number up by one.
' Every method runs the same sequence. It derives the next version string from MiVersion and
' writes an X-prefixed copy of the current version into the VERSION table. It shows progress on
' the Abriendo label, runs its ALTER, CREATE, DROP or DELETE statements through Datos.Sql, and
' finally stores the new value in MiVersion and in VERSION. Each method reads MiVersion and leaves
' it advanced, so calling them in ascending order moves the version one step per call. None of
' them checks that MiVersion holds the number its name refers to.
Imports System.Data.OleDb
Imports System.Management
Imports System.Security.Cryptography
Imports Gma.QrCodeNet.Encoding
Imports MailKit.Net.Imap
Imports MimeKit

Imports System.Net.Http


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"

#End Region

#Region "Actualiza las Tablas"
    ''' <summary>
    ''' Upgrades the schema one step after Version_150_151. It adds columns to MODE, DDCTC, CORTC
    ''' and ASDE, removes the F01–F20 columns from DDCTC and DORTC, creates DORTE, CFGSEM, PIAGA and
    ''' PIAGT with unique indexes, and deletes some CFGPRE rows.
    ''' </summary>
    Public Sub Version_151_152()
        ' 1 - Capturar versión
        Dim Ver_Old As String
        Dim Serie As Integer
        Dim Ver_New As String
        Dim Cadena As String
        ' Takes characters 3–5 of MiVersion as the serial number. For "01151", Mid gives "151",
        ' Val gives 151 and Serie is 152. If MiVersion is shorter than three characters, Mid
        ' returns "" and Val gives 0, so Serie becomes 1.
        Serie = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters and pads the serial to three digits, so "01151" becomes
        ' "01152". A serial of 1000 or more is not truncated, and the result then has six
        ' characters.
        Ver_New = Mid(MiVersion, 1, 2) & Format(Serie, "000")
        ' 2 - Marcar básicas iniciadas con desactivado
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' 3 - Actualizar versión
        Depura("Actualizando versión " & MiVersion & " a " & Ver_New & "(" & Glo_Catalogo & ")", False)
        ' At this point VERSION holds "X" plus the old version, so an upgrade that stops early
        ' leaves that marked value stored instead of either version number.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_New & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label and the wait cursor before the long run of synchronous
        ' statements blocks the UI thread.
        Application.DoEvents()
        ' Only while Iniciando7 is set does every later failing statement get skipped, for example
        ' adding a column that already exists. Otherwise an error raised here leaves the method
        ' before VERSION is rewritten, so the X-marked value remains.
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Aqui se pone la actualización
        Cadena = "ALTER TABLE MODE ADD MARMODE CHAR(15)"
        ' Each statement built in Cadena passes through Arregla_Sql before execution. The CREATE
        ' INDEX, DELETE and VERSION statements are passed to Datos.Sql directly.
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' DDCTC gains a three-character series and an integer number column, the same pair of
        ' types that serves as the key of CORTC and DORTC.
        Cadena = "ALTER TABLE DDCTC ADD SERODDCTC CHAR(3)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC ADD NUMODDCTC INT"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' CORTC is created by Version_150_151, so these six columns, paired CHAR(8) and DATE
        ' fields, can only be added after that step has run.
        Cadena = "ALTER TABLE CORTC ADD ESTCORTC CHAR(1)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CORTC ADD CORCORTC CHAR(8)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CORTC ADD FCRCORTC DATE"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CORTC ADD CONCORTC CHAR(8)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CORTC ADD FCNCORTC DATE"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CORTC ADD PLACORTC CHAR(8)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CORTC ADD FPLCORTC DATE"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' Removes the twenty F columns from DDCTC one statement per column, and their data is
        ' lost. Under On Error Resume Next, a column that is already absent simply fails and is
        ' skipped.
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F01DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F02DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F03DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F04DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F05DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F06DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F07DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F08DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F09DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F10DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F11DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F12DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F13DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F14DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F15DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F16DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F17DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F18DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F19DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DDCTC DROP COLUMN F20DDCTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' The F01–F20 columns of DORTC were defined by the CREATE TABLE in Version_150_151. After
        ' these drops the table keeps its key, its reference columns and O01–O20.
        Cadena = "ALTER TABLE DORTC DROP COLUMN F01DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F02DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F03DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F04DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F05DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F06DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F07DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F08DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F09DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F10DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F11DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F12DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F13DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F14DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F15DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F16DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F17DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F18DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F19DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DORTC DROP COLUMN F20DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' Creates DORTE with the same leading layout as DORTC (series, number, line, model, colour
        ' code, warehouse), followed by a two-character code and twenty integer columns C01–C20.
        Cadena = "CREATE TABLE DORTE ( SERDORTE CHAR(3), " &
                  " NUMDORTE INT, " &
                  " LINDORTE INT, " &
                  " MODDORTE CHAR(15), " &
                  " COLDORTE CHAR(4), " &
                  " ALMDORTE DECIMAL, " &
                  " CLVDORTE CHAR(2), " &
                  " C01DORTE INT, " &
                  " C02DORTE INT, " &
                  " C03DORTE INT, " &
                  " C04DORTE INT, " &
                  " C05DORTE INT, " &
                  " C06DORTE INT, " &
                  " C07DORTE INT, " &
                  " C08DORTE INT, " &
                  " C09DORTE INT, " &
                  " C10DORTE INT, " &
                  " C11DORTE INT, " &
                  " C12DORTE INT, " &
                  " C13DORTE INT, " &
                  " C14DORTE INT, " &
                  " C15DORTE INT, " &
                  " C16DORTE INT, " &
                  " C17DORTE INT, " &
                  " C18DORTE INT, " &
                  " C19DORTE INT, " &
                  " C20DORTE INT) "
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' The unique index on series, number and line rejects a second DORTE row with the same
        ' three values. If the CREATE TABLE failed, this statement fails as well.
        Datos.Sql("CREATE UNIQUE INDEX [I_DORTE] ON [DORTE]([SERDORTE],[NUMDORTE],[LINDORTE])", "", False, True)
        ' CFGSEM holds one row per ten-character code. It has two MEMO columns and two DECIMAL
        ' columns between them.
        Cadena = "CREATE TABLE CFGSEM ( CODCFGSEM CHAR(10), " &
                  " DESCFGSEM CHAR(60), " &
                  " CONCFGSEM MEMO, " &
                  " AMACFGSEM DECIMAL, " &
                  " ROJCFGSEM DECIMAL, " &
                  " ACCCFGSEM MEMO, " &
                  " MENCFGSEM CHAR(250)) "
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' The unique index makes CODCFGSEM the key of CFGSEM.
        Datos.Sql("CREATE UNIQUE INDEX [I_CFGSEM] ON [CFGSEM]([CODCFGSEM])", "", False, True)
        ' Adds a 20-character column to ASDE. Existing rows get no value for it from this
        ' statement.
        Cadena = "ALTER TABLE ASDE ADD NREASDE CHAR(20)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' Deletes only those CFGPRE rows where the user is 'XTODOS', the key starts with the given
        ' prefix and the value starts with S. Rows for other users, and rows with any other value,
        ' are kept.
        Datos.Sql("DELETE FROM CFGPRE WHERE USUCFGPRE = 'XTODOS' AND CLACFGPRE LIKE 'TXT.M-CO1.ACUMULA.DEFTXT%' AND VALCFGPRE LIKE 'S%'", "", False, True)
        ' PIAGA links a DECIMAL value with a 15-character article code and stores one CHAR(1) flag
        ' per pair.
        Cadena = "CREATE TABLE PIAGA ( AGEPIAGA DECIMAL, " &
                  " ARTPIAGA CHAR(15), " &
                  " PROPIAGA CHAR(1) ) "
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' A pair of AGEPIAGA and ARTPIAGA values can appear only once.
        Datos.Sql("CREATE UNIQUE INDEX [I_PIAGA] ON [PIAGA]([AGEPIAGA],[ARTPIAGA])", "", False, True)
        ' PIAGT uses the same shape as PIAGA, but keys on two DECIMAL columns. Its unique index
        ' below allows one row per pair.
        Cadena = "CREATE TABLE PIAGT ( AGEPIAGT DECIMAL, " &
                  " TICPIAGT DECIMAL, " &
                  " PROPIAGT CHAR(1) ) "
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Datos.Sql("CREATE UNIQUE INDEX [I_PIAGT] ON [PIAGT]([AGEPIAGT],[TICPIAGT])", "", False, True)
        ' MiVersion is advanced before VERSION is written, so a following upgrade method derives
        ' its number from this new value.
        MiVersion = Ver_New
        Datos.Sql("UPDATE VERSION SET VER = '" & Ver_New & "'", "", False, True)
        ' 4 - Marcar básicas iniciadas con activado
        Abriendo.Text = "Nueva versión " & Ver_New & " actualizada"
        ' Repaints the completion message. The wait cursor set above is not restored here.
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades the schema one step after Version_149_150. It redefines the VA columns of CEN,
    ''' replaces table CORT with CORTC, and rebuilds DORTC with extra model, colour, warehouse and
    ''' series columns.
    ''' </summary>
    Public Sub Version_150_151()
        ' 1 - Capturar versión
        Dim Ver_Old As String
        Dim Serie As Integer
        Dim Ver_New As String
        Dim Cadena As String
        ' The same derivation as in the other steps: "01150" gives Serie 151 and Ver_New "01151".
        Serie = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_New = Mid(MiVersion, 1, 2) & Format(Serie, "000")
        ' 2 - Marcar básicas iniciadas con desactivado
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' 3 - Actualizar versión
        Depura("Actualizando versión " & MiVersion & " a " & Ver_New & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_New & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' With errors suppressed, a DROP of a column or table that does not exist fails silently
        ' and the following statements still run.
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Aqui se pone la actualización
        Cadena = "ALTER TABLE CEN DROP COLUMN VA0CEN"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CEN DROP COLUMN VA1CEN"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CEN DROP COLUMN VA2CEN"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' Re-adds the columns with new types. VA2CEN changes from DECIMAL to CHAR(3), which is why
        ' it is dropped instead of altered in place.
        Cadena = "ALTER TABLE CEN ADD VA0CEN CHAR(3)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CEN ADD VA1CEN CHAR(1)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CEN ADD VA2CEN CHAR(3)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' VA3CEN now takes the DECIMAL role that VA2CEN had in Version_148_149.
        Cadena = "ALTER TABLE CEN ADD VA3CEN DECIMAL"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' Removes table CORT with all its rows. CORTC, created next, is keyed by series and number
        ' and has start and end dates and a MEMO field.
        Cadena = "DROP TABLE CORT"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "CREATE TABLE CORTC ( SERCORTC CHAR(3), " &
                          " NUMCORTC INT, " &
                          " FEICORTC DATE, " &
                          " FEFCORTC DATE, " &
                          " OBSCORTC MEMO ) "
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' A series and number pair identifies at most one CORTC row.
        Datos.Sql("CREATE UNIQUE INDEX [I_CORTC] ON [CORTC]([SERCORTC],[NUMCORTC])", "", False, True)
        ' Drops the DORTC built by Version_149_150 and creates it again, so rows stored under the
        ' earlier layout are lost. The new layout adds MODDORTC, COLDORTC, ALMDORTC and SERPDORTC.
        Cadena = "DROP TABLE DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "CREATE TABLE DORTC ( SERDORTC CHAR(3), " &
                          " NUMDORTC INT, " &
                          " LINDORTC INT, " &
                          " MODDORTC CHAR(15), " &
                          " COLDORTC CHAR(4), " &
                          " ALMDORTC DECIMAL, " &
                          " DOCPDORTC CHAR(3), " &
                          " TIPPDORTC CHAR(1), " &
                          " SERPDORTC CHAR(3), " &
                          " NUMPDORTC INT, " &
                          " LINPDORTC INT, " &
                          " O01DORTC INT, " &
                          " O02DORTC INT, " &
                          " O03DORTC INT, " &
                          " O04DORTC INT, " &
                          " O05DORTC INT, " &
                          " O06DORTC INT, " &
                          " O07DORTC INT, " &
                          " O08DORTC INT, " &
                          " O09DORTC INT, " &
                          " O10DORTC INT, " &
                          " O11DORTC INT, " &
                          " O12DORTC INT, " &
                          " O13DORTC INT, " &
                          " O14DORTC INT, " &
                          " O15DORTC INT, " &
                          " O16DORTC INT, " &
                          " O17DORTC INT, " &
                          " O18DORTC INT, " &
                          " O19DORTC INT, " &
                          " O20DORTC INT, " &
                          " F01DORTC INT, " &
                          " F02DORTC INT, " &
                          " F03DORTC INT, " &
                          " F04DORTC INT, " &
                          " F05DORTC INT, " &
                          " F06DORTC INT, " &
                          " F07DORTC INT, " &
                          " F08DORTC INT, " &
                          " F09DORTC INT, " &
                          " F10DORTC INT, " &
                          " F11DORTC INT, " &
                          " F12DORTC INT, " &
                          " F13DORTC INT, " &
                          " F14DORTC INT, " &
                          " F15DORTC INT, " &
                          " F16DORTC INT, " &
                          " F17DORTC INT, " &
                          " F18DORTC INT, " &
                          " F19DORTC INT, " &
                          " F20DORTC INT) "
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' The index must be created again because it was removed together with the dropped table.
        Datos.Sql("CREATE UNIQUE INDEX [I_DORTC] ON [DORTC]([SERDORTC],[NUMDORTC],[LINDORTC])", "", False, True)
        ' Stores the new version in memory and then in the VERSION table, replacing the X-marked
        ' value written at the start.
        MiVersion = Ver_New
        Datos.Sql("UPDATE VERSION SET VER = '" & Ver_New & "'", "", False, True)
        ' 4 - Marcar básicas iniciadas con activado
        Abriendo.Text = "Nueva versión " & Ver_New & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades the schema one step after Version_148_149. It rebuilds DORTC with document
    ''' reference columns and twenty O and twenty F integer columns, and adds a DECIMAL total to
    ''' DDCTC.
    ''' </summary>
    Public Sub Version_149_150()
        ' 1 - Capturar versión
        Dim Ver_Old As String
        Dim Serie As Integer
        Dim Ver_New As String
        Dim Cadena As String
        ' For example, "01149" gives Serie 150 and Ver_New "01150".
        Serie = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_New = Mid(MiVersion, 1, 2) & Format(Serie, "000")
        ' 2 - Marcar básicas iniciadas con desactivado
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' 3 - Actualizar versión
        Depura("Actualizando versión " & MiVersion & " a " & Ver_New & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_New & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' While Iniciando7 is set, the DROP TABLE below does not stop the upgrade on a database
        ' that has no DORTC yet.
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Aqui se pone la actualización
        Cadena = "DROP TABLE DORTC"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "CREATE TABLE DORTC ( SERDORTC CHAR(3), " &
                          " NUMDORTC INT, " &
                          " LINDORTC INT, " &
                          " DOCPDORTC CHAR(3), " &
                          " TIPPDORTC CHAR(1), " &
                          " NUMPDORTC INT, " &
                          " LINPDORTC INT, " &
                          " O01DORTC INT, " &
                          " O02DORTC INT, " &
                          " O03DORTC INT, " &
                          " O04DORTC INT, " &
                          " O05DORTC INT, " &
                          " O06DORTC INT, " &
                          " O07DORTC INT, " &
                          " O08DORTC INT, " &
                          " O09DORTC INT, " &
                          " O10DORTC INT, " &
                          " O11DORTC INT, " &
                          " O12DORTC INT, " &
                          " O13DORTC INT, " &
                          " O14DORTC INT, " &
                          " O15DORTC INT, " &
                          " O16DORTC INT, " &
                          " O17DORTC INT, " &
                          " O18DORTC INT, " &
                          " O19DORTC INT, " &
                          " O20DORTC INT, " &
                          " F01DORTC INT, " &
                          " F02DORTC INT, " &
                          " F03DORTC INT, " &
                          " F04DORTC INT, " &
                          " F05DORTC INT, " &
                          " F06DORTC INT, " &
                          " F07DORTC INT, " &
                          " F08DORTC INT, " &
                          " F09DORTC INT, " &
                          " F10DORTC INT, " &
                          " F11DORTC INT, " &
                          " F12DORTC INT, " &
                          " F13DORTC INT, " &
                          " F14DORTC INT, " &
                          " F15DORTC INT, " &
                          " F16DORTC INT, " &
                          " F17DORTC INT, " &
                          " F18DORTC INT, " &
                          " F19DORTC INT, " &
                          " F20DORTC INT) "
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' Unique on series, number and line, the same key later given to the DORTC rebuilt in
        ' Version_150_151.
        Datos.Sql("CREATE UNIQUE INDEX [I_DORTC] ON [DORTC]([SERDORTC],[NUMDORTC],[LINDORTC])", "", False, True)
        ' Adds a DECIMAL column to DDCTC. Rows already present get no value for it from this
        ' statement.
        Cadena = "ALTER TABLE DDCTC ADD TOTDDCTC DECIMAL"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' The next method reads this value of MiVersion to compute its own target version.
        MiVersion = Ver_New
        Datos.Sql("UPDATE VERSION SET VER = '" & Ver_New & "'", "", False, True)
        ' 4 - Marcar básicas iniciadas con activado
        Abriendo.Text = "Nueva versión " & Ver_New & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Upgrades the schema one step after version 148. It adds columns to CDCTC, CEN, DEN, CESCO
    ''' and DESCO and creates no tables.
    ''' </summary>
    Public Sub Version_148_149()
        Dim Ver_Old As String
        Dim Serie As Integer
        Dim Ver_New As String
        Dim Cadena As String
        ' For example, "01148" gives Serie 149 and Ver_New "01149". Only characters 3–5 are read,
        ' so any characters after the fifth are dropped from Ver_New.
        Serie = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_New = Mid(MiVersion, 1, 2) & Format(Serie, "000")
        ' 2 - Marcar básicas iniciadas con desactivado
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' 3 - Actualizar versión
        Depura("Actualizando versión " & MiVersion & " a " & Ver_New & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_New & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Errors are suppressed only from this point on, so a failure in the X-marking UPDATE or
        ' in Depura is not skipped.
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Aqui se pone la actualización
        Cadena = "ALTER TABLE CDCTC ADD FELCDCTC DATE"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' These three CEN columns are dropped and recreated by Version_150_151, where VA2CEN
        ' becomes CHAR(3).
        Cadena = "ALTER TABLE CEN ADD VA0CEN CHAR(3)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CEN ADD VA1CEN CHAR(1)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CEN ADD VA2CEN DECIMAL"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' Adds DECIMAL columns to DEN and CESCO. Neither table is touched by the later upgrade
        ' steps.
        Cadena = "ALTER TABLE DEN ADD ASIDEN DECIMAL"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CESCO ADD TOTCESCO DECIMAL"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' DESCO gains a 65-character text column and two DECIMAL columns.
        Cadena = "ALTER TABLE DESCO ADD OBSDESCO CHAR(65)"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DESCO ADD IMPDESCO DECIMAL"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE DESCO ADD TOTDESCO DECIMAL"
        Datos.Sql(Arregla_Sql(Cadena), "", False, True)
        ' Updating MiVersion before the VERSION row means that, if the final UPDATE fails without
        ' raising, memory and the database disagree. Version_149_150 would then still start from
        ' the in-memory value.
        MiVersion = Ver_New
        Datos.Sql("UPDATE VERSION SET VER = '" & Ver_New & "'", "", False, True)
        ' 4 - Marcar básicas iniciadas con activado
        Abriendo.Text = "Nueva versión " & Ver_New & " actualizada"
        ' Lets the form show the final message before control returns to the caller.
        Application.DoEvents()
    End Sub
#End Region
End Class
