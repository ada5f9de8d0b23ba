' Upgrades the database schema and seed data one version step at a time, from 177 to 182, with
' each step as a method on the startup form. Every Version_* method follows the same sequence. It
' derives the next version string from MiVersion, marks the VERSION table with an X-prefixed copy
' of the current version, and applies its DDL or data statements through Sql. It then writes the
' new version to VERSION and to MiVersion and shows it on the Abriendo label. No method checks
' which version is current, so the steps must be called in ascending order, each only when
' MiVersion matches the starting number in its name; the X mark stays in VERSION if a step stops
' before its final update.
Imports System.Data.SqlClient
Imports MimeKit.Encodings
Imports Gma.QrCodeNet.Encoding
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports MailKit.Net.Smtp
Imports MimeKit
Imports System.IO.Ports

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates table ROY and adds MODAGC to AGC. It also adds 24 DECIMAL columns to eight tables,
    ''' naming each column as a prefix plus the table's name, for example PesoNCrc on Crc.
    ''' </summary>
    Public Sub Version_181_182()
        Dim NuevaVersion As String
        ' Characters 3 to 5 of MiVersion hold the three-digit step number. With MiVersion "01181",
        ' Mid gives "181", Val gives 181 and WVersion is 182. A non-numeric slice makes Val return
        ' 0, so WVersion becomes 1.
        Dim WVersion As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        ' The first two characters are kept as they are and the step is zero-padded to three
        ' digits, so "01181" becomes "01182". A step of 999 would format as "1000" and make the
        ' string one character longer.
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(WVersion, "000")
        ' Written before any change is made. A run that stops partway therefore leaves VERSION
        ' holding the X-prefixed old version, for example "X01181", rather than a number that
        ' claims the step finished.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the Abriendo text and the wait cursor before the run of statements
        ' below keeps the UI thread busy.
        Application.DoEvents()
        ' Errors from the statements that follow are skipped only when Iniciando7 is set, so the
        ' step can continue past a failing statement, such as an ALTER on a column that already
        ' exists on a rerun. The X mark and log line above are outside this handler. Without
        ' Iniciando7, an error raised below leaves the step unfinished and VERSION still X-marked.
        If Iniciando7 Then On Error Resume Next
        Dim Orden As String
        Orden = "CREATE TABLE ROY ( ARTROY CHAR(15),  AGEROY INT, IMPROY DECIMAL ) "
        Sql(Arregla_Sql(Orden), "", False, True)
        ' The unique index makes the pair (ARTROY, AGEROY) the key of ROY, so a second row with
        ' the same pair is rejected. Unlike the CREATE TABLE, this statement goes to Sql without
        ' passing through Arregla_Sql.
        Sql("CREATE UNIQUE INDEX [I_ROY] ON [ROY]([ARTROY],[AGEROY])", "", False, True)

        Orden = "ALTER TABLE AGC ADD MODAGC CHAR(1)"
        Sql(Arregla_Sql(Orden), "", False, True)

        ' Columns follow one pattern: the prefix PesoN, PesoB or Volumen plus the table's own
        ' name. They are added first to Crc, Cpc, Cac and Cfc, then to Crp, Cpp, Cap and Cfp.
        Orden = "ALTER TABLE Crc ADD PesoNCrc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cpc ADD PesoNCpc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cac ADD PesoNCac DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cfc ADD PesoNCfc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)

        Orden = "ALTER TABLE Crc ADD PesoBCrc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cpc ADD PesoBCpc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cac ADD PesoBCac DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cfc ADD PesoBCfc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)

        Orden = "ALTER TABLE Crc ADD VolumenCrc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cpc ADD VolumenCpc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cac ADD VolumenCac DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cfc ADD VolumenCfc DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)

        ' Same three prefixes, applied to the second group of four tables.
        Orden = "ALTER TABLE Crp ADD PesoNCrp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cpp ADD PesoNCpp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cap ADD PesoNCap DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cfp ADD PesoNCfp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)

        Orden = "ALTER TABLE Crp ADD PesoBCrp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cpp ADD PesoBCpp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cap ADD PesoBCap DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cfp ADD PesoBCfp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)

        Orden = "ALTER TABLE Crp ADD VolumenCrp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cpp ADD VolumenCpp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cap ADD VolumenCap DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE Cfp ADD VolumenCfp DECIMAL"
        Sql(Arregla_Sql(Orden), "", False, True)

        ' MiVersion is updated before the final write, so once the UPDATE runs the in-memory and
        ' stored values agree. The next Version_* call derives its number from this value.
        MiVersion = NuevaVersion
        ' Overwrites the X mark. Only reaching this line records the step as finished in VERSION.
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the single CHAR(1) column ETIDORTE to DORTE, using the same mark, apply and record
    ''' sequence as the other steps.
    ''' </summary>
    Public Sub Version_180_181()
        Dim NuevaVersion As String
        Dim WVersion As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(WVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Orden As String
        Orden = "ALTER TABLE DORTE ADD ETIDORTE CHAR(1)"
        Sql(Arregla_Sql(Orden), "", False, True)
        MiVersion = NuevaVersion
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds six CHAR(25) columns to MODE. Each name is CO, then a digit from 1 to 3, then a digit 1
    ''' or 2, then MODE, from CO11MODE up to CO32MODE.
    ''' </summary>
    Public Sub Version_179_180()
        Dim NuevaVersion As String
        Dim WVersion As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(WVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Orden As String
        Orden = "ALTER TABLE MODE ADD CO11MODE CHAR(25)"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE MODE ADD CO12MODE CHAR(25)"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE MODE ADD CO21MODE CHAR(25)"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE MODE ADD CO22MODE CHAR(25)"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE MODE ADD CO31MODE CHAR(25)"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE MODE ADD CO32MODE CHAR(25)"
        Sql(Arregla_Sql(Orden), "", False, True)
        MiVersion = NuevaVersion
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Replaces table TXT with a new table TXD, which has a CHAR(10) code and a MEMO column. Rows
    ''' in TXT are dropped, not copied.
    ''' </summary>
    Public Sub Version_178_179()
        Dim NuevaVersion As String
        Dim WVersion As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(WVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Orden As String
        ' The DROP runs first. If it fails while Iniciando7 is set, the error is skipped and TXD
        ' is still created.
        Orden = "DROP TABLE TXT"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "CREATE TABLE TXD ( CODTXD CHAR(10),  TXDTXD MEMO ) "
        Sql(Arregla_Sql(Orden), "", False, True)
        ' Makes CODTXD unique, so each code holds at most one text. Like the ROY index, it is sent
        ' to Sql without Arregla_Sql.
        Sql("CREATE UNIQUE INDEX [I_TXD] ON [TXD]([CODTXD])", "", False, True)
        MiVersion = NuevaVersion
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Reseeds the PAR slots SEM01 to SEM10 and replaces every row of CFGSEM with twelve fixed
    ''' entries. Each PAR row's VALPAR names a CFGSEM code. ENTREGAS and RECEPCION are inserted into
    ''' CFGSEM, but no SEM slot points at them.
    ''' </summary>
    Public Sub Version_177_178()
        Dim NuevaVersion As String
        Dim WVersion As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(WVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Same Iniciando7 rule as the other steps: with it set, a failing DELETE or INSERT is
        ' skipped and the rest of the seeding continues.
        If Iniciando7 Then On Error Resume Next
        ' Deleting each code before inserting it means a rerun of this step never leaves two rows
        ' for one code.
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM01'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM02'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM03'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM04'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM05'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM06'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM07'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM08'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM09'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'SEM10'", "", False, True)

        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM01','COBROS','Semáforo 01')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM02','IMPORTECOB','Semáforo 02')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM03','DEVOLUCION','Semáforo 03')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM04','REMESAS','Semáforo 04')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM05','IMPORTEREM','Semáforo 05')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM06','PAGOS','Semáforo 06')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM07','IMPORTEPAG','Semáforo 07')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM08','PENDFAC','Semáforo 08')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM09','CONTABCLI','Semáforo 09')", "", False, True)
        Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR, NOMPAR) VALUES ('ADMIN','SEM10','CONTABPRO','Semáforo 10')", "", False, True)

        ' CFGSEM is emptied entirely, so any rows added or edited before this step are lost and
        ' only the twelve below remain.
        Sql("DELETE FROM CFGSEM", "", False, True)
        ' Each row stores a query in CONCFGSEM that returns one number, either a COUNT or a SUM.
        ' It also holds two thresholds as text in AMACFGSEM and ROJCFGSEM, where the first is
        ' lower in every row (here 400 and 500), plus an action string in ACCCFGSEM and a short
        ' label in MENCFGSEM. Doubled quotes such as ''X'' store 'X' inside the query text. The
        ' vbTab and space padding sit between values, outside the quoted literals, so none of it
        ' reaches the stored data.
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('COBROS',    " & vbTab & "'RECIBOS PENDIENTES',                                          " & vbTab & "'SELECT COUNT(*) FROM CAR WHERE ESTCAR < ''X'''," & vbTab & "    '400'," & vbTab & "'500'," & vbTab & "'(FUN-ABRE-PANTA=M-CO1|(BOT-BUSCAR))'," & vbTab & "                                        'Cobros pendientes')", "", False, True)
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('CONTABCLI', " & vbTab & "'FACTURAS DE CLIENTE PENDIENTES DE ENLAZAR A CONTABILIDAD',    " & vbTab & "'SELECT COUNT(*) FROM CFC WHERE ESTCFC < ''X'''," & vbTab & "    '10'," & vbTab & "'100'," & vbTab & "'(FUN-ABRE-PANTA=U-CLI-CON|)'," & vbTab & "                                                'Contab. Clientes')", "", False, True)
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('CONTABPRO', " & vbTab & "'FACTURAS DE PROVEED PENDIENTES DE ENLAZAR A CONTABILIDAD',    " & vbTab & "'SELECT COUNT(*) FROM CFP WHERE ESTCFP < ''X'''," & vbTab & "    '10'," & vbTab & "'100'," & vbTab & "'(FUN-ABRE-PANTA=U-PRO-CON|)'," & vbTab & "                                                'Contab. Proveed.')", "", False, True)
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('DEVOLUCION'," & vbTab & "'DEVOLUCIONES',                                                " & vbTab & "'SELECT COUNT(*) FROM CAR WHERE ESTCAR = ''D'''," & vbTab & "    '10'," & vbTab & "'100'," & vbTab & "'(FUN-ABRE-PANTA=M-CAR|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCAR|D)(BOT-HER-ACE))'," & vbTab & "'Devoluciones')", "", False, True)
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('ENTREGAS',  " & vbTab & "'ENTREGA DE PEDIDOS PENDIENTE',                                " & vbTab & "'SELECT COUNT(*) FROM CPC WHERE ESTCPC < ''X'''," & vbTab & "    '500'," & vbTab & "'800'," & vbTab & "'(FUN-ABRE-PANTA=M-CPC|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCPC|<X)(BOT-HER-ACE))'," & vbTab & "'Entrega pedidos')", "", False, True)
        ' This row and the next two sum amounts instead of counting rows, so their thresholds of
        ' 10000 and 50000 are amounts rather than row counts. Their padding uses plain spaces,
        ' with no vbTab.
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('IMPORTECOB'," & vbTab & "'IMPORTE TOTAL PENDIENTE DE COBRO',                            " & vbTab & "'SELECT SUM(IMPCAR) FROM CAR WHERE ESTCAR < ''X''',   '10000','50000',  '(FUN-ABRE-PANTA=M-CAR|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCAR|<X)(BOT-HER-ACE))'," & vbTab & "'Importe cobros')", "", False, True)
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('IMPORTEPAG'," & vbTab & "'IMPORTE TOTAL PENDIENTE DE PAGO',                             " & vbTab & "'SELECT SUM(IMPCPR) FROM CPR WHERE ESTCPR < ''X''',   '10000','50000',  '(FUN-ABRE-PANTA=M-CPR|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCPR|<X)(BOT-HER-ACE))'," & vbTab & "'Importe pagos')", "", False, True)
        ' The only summed query that filters on ESTCAR = 'B' rather than < 'X', so it totals a
        ' narrower set of CAR rows than IMPORTECOB does.
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('IMPORTEREM'," & vbTab & "'IMPORTE DE RECIBOS PENDIENTES DE SER REMESADOS',              " & vbTab & "'SELECT SUM(IMPCAR) FROM CAR WHERE ESTCAR = ''B''',   '10000','50000',  '(FUN-ABRE-PANTA=M-RE1|)'," & vbTab & "                                                    'Importe remesar')", "", False, True)
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('PAGOS',     " & vbTab & "'PAGOS PENDIENTES',                                            " & vbTab & "'SELECT COUNT(*) FROM CPR WHERE ESTCPR < ''X'''," & vbTab & "    '300'," & vbTab & "'700'," & vbTab & "'(FUN-ABRE-PANTA=M-PA1|(BOT-BUSCAR))'," & vbTab & "                                        'Pagos pendientes')", "", False, True)
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('PENDFAC',   " & vbTab & "'ALBARANES PENDIENTES DE FACTURAR',                            " & vbTab & "'SELECT COUNT(*) FROM CAC WHERE ESTCAC < ''X'''," & vbTab & "    '500'," & vbTab & "'800'," & vbTab & "'(FUN-ABRE-PANTA=U-DOC-ENL|(BOT-EALBFAC))'," & vbTab & "                                    'Pendiente facturar')", "", False, True)
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('RECEPCION', " & vbTab & "'RECEPCIÓN DE PEDIDOS DE PROVEEDOR',                           " & vbTab & "'SELECT COUNT(*) FROM CPP WHERE ESTCPP < ''X'''," & vbTab & "    '500'," & vbTab & "'800'," & vbTab & "'(FUN-ABRE-PANTA=M-CPP|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCPP|<X)(BOT-HER-ACE))'," & vbTab & "'Recepción pedidos')", "", False, True)
        ' Last of the twelve rows. Insert order is alphabetical by code here, but nothing in this
        ' step relies on that order.
        Sql("INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('REMESAS',   " & vbTab & "'RECIBOS REMESADOS PENDIENTE DE CONTABILIZAR',                 " & vbTab & "'SELECT COUNT(*) FROM CAR WHERE ESTCAR = ''R'''," & vbTab & "    '10'," & vbTab & "'100'," & vbTab & "'(FUN-ABRE-PANTA=U-REM-CON|)'," & vbTab & "                                                'Remesas contab.')", "", False, True)

        ' Same closing sequence as the other steps: the new number reaches MiVersion first, then
        ' VERSION, then the label.
        MiVersion = NuevaVersion
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
End Class
