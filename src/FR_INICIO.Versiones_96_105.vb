' Upgrades the database schema one version step at a time, with one method per step from 96 up to
' 105. Every method follows the same pattern: it derives the next version from the shared
' MiVersion and writes an X-prefixed marker into VERSION. It then shows progress on the Abriendo
' label, runs its statements through Sql, and stores the new number in both MiVersion and VERSION.
' Because each method reads MiVersion and leaves it advanced, calling them in ascending order
' carries the value from one step into the next. Later steps rely on earlier ones: for example,
' the LOT columns added in 101 -> 102 go into the CLG and POG tables created in 97 -> 98 and 98 ->
' 99.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates four tables in two pairs with matching layouts: Z11 and Z13 share one column set,
    ''' and Z12 and Z14 share another. Z11 and Z13 get a unique index on the Pol column alone, so
    ''' each Pol value appears at most once. Z12 and Z14 are keyed on Pol plus Lin, which allows
    ''' several rows per Pol value.
    ''' </summary>
    Sub Version_104_105()
        '----------------------SI ES ASI ACTUALIZAMOS 104 -> 105--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean
        Dim Depurar As Boolean

        ' The step number comes from characters 3 to 5 of MiVersion, not from the method name, and
        ' the first two characters are kept as a prefix. A value such as "01104" gives Mid =
        ' "104", Ocurre = 105 and N_Version = "01105". If those characters start with no digits,
        ' Val returns 0 and the result becomes the prefix followed by "001".
        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        ' The old number stays behind the X until the closing UPDATE writes N_Version, so a run
        ' that stops between the two leaves VERSION holding X plus the old number.
        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        ' The same from/to text, tagged with Glo_Catalogo, goes to Depura and to the Abriendo
        ' label. DoEvents lets the label and the wait cursor paint before the statements that
        ' follow run on this same thread.
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Errors are suppressed only when Iniciando7 is True. From here to the end of the method,
        ' a failing statement (such as a CREATE TABLE for a table left by an earlier interrupted
        ' run) is skipped and the version is still advanced. If an error is raised while
        ' Iniciando7 is False, it leaves the method before VERSION is rewritten, so the X marker
        ' remains.
        If Iniciando7 Then
            On Error Resume Next
        End If


        Instruc = "CREATE TABLE Z11 ( PolZ11 DECIMAL,  ClaZ11 CHAR(2),  SerZ11 CHAR(2),  NumZ11 CHAR(10),  CecZ11 DECIMAL,  CepZ11 DECIMAL,  FepZ11 DATE,  FecZ11 DATE,  Cr1Z11 DECIMAL,  Cr2Z11 DECIMAL,  Cr3Z11 DATE,  NomZ11 CHAR(35),  Ap1Z11 CHAR(35),  Ap2Z11 CHAR(35),  DniZ11 CHAR(15),  CpoZ11 CHAR(5),  PobZ11 CHAR(35),  DirZ11 CHAR(35),  PorZ11 CHAR(4),  ViaZ11 CHAR(2),  MunZ11 DECIMAL,  RutZ11 DECIMAL,  EscZ11 CHAR(3),  PisZ11 CHAR(2),  PueZ11 CHAR(3),  BlqZ11 CHAR(4),  UrbZ11 CHAR(35),  EdiZ11 CHAR(35),  TelZ11 CHAR(15),  UsoZ11 CHAR(2),  BotZ11 DECIMAL,  EstZ11 CHAR(1),  FiaZ11 DECIMAL,  FebZ11 DATE,  FidZ11 DECIMAL,  ObsZ11 CHAR(65),  NemZ11 CHAR(20),  CemZ11 CHAR(15),  EmpZ11 CHAR(15),  FeiZ11 CHAR(10),  UniZ11 CHAR(2),  CsiZ11 CHAR(1),  CciZ11 CHAR(1),  CltZ11 CHAR(1),  CldZ11 CHAR(1),  EtfZ11 CHAR(1),  OsiZ11 CHAR(1),  OciZ11 CHAR(1),  PoaZ11 CHAR(8),  FoaZ11 CHAR(10),  TcoZ11 CHAR(5),  CviZ11 CHAR(5),  PtlZ11 CHAR(5),  CloZ11 CHAR(4),  CprZ11 CHAR(2),  NifZ11 CHAR(20),  EmcZ11 CHAR(20),  Ui3Z11 DECIMAL,  k12Z11 DECIMAL,  Ct1Z11 DECIMAL,  Ct2Z11 DECIMAL,  Ct3Z11 DECIMAL,  AutZ11 CHAR(1),  ScoZ11 CHAR(1),  DesZ11 CHAR(1),  CorZ11 CHAR(1),  Ob1Z11 CHAR(65) ) "
        ' Arregla_Sql is applied to the CREATE TABLE and ALTER TABLE text, but the CREATE INDEX
        ' and UPDATE statements are passed to Sql unchanged.
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        ' Uniqueness on POLZ11 alone means the database rejects a second Z11 row with the same Pol
        ' value.
        Instruc = "CREATE UNIQUE INDEX [I_Z11] ON [Z11]([POLZ11])"
        Sql(Instruc, "", False, True)

        Instruc = "CREATE TABLE Z12 ( PolZ12 DECIMAL,  LinZ12 DECIMAL,  ClaZ12 CHAR(2),  SerZ12 CHAR(2),  NumZ12 CHAR(7),  Cl1Z12 CHAR(2),  Se1Z12 CHAR(2),  Nu1Z12 CHAR(10),  FecZ12 DATE,  BotZ12 DECIMAL,  FiaZ12 DECIMAL,  FebZ12 DATE,  FidZ12 DECIMAL,  TsuZ12 CHAR(5),  Ud1Z12 DECIMAL,  Ui3Z12 DECIMAL,  K12Z12 DECIMAL,  CsrZ12 CHAR(7),  CcrZ12 CHAR(7),  CltZ12 CHAR(7),  CldZ12 CHAR(7),  OsrZ12 CHAR(7),  OcrZ12 CHAR(7),  EstZ12 CHAR(1) ) "
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        ' With this composite key, the same POLZ12 value may repeat as long as LINZ12 differs. For
        ' example, rows (7,1) and (7,2) both fit, but a second (7,1) is rejected.
        Instruc = "CREATE UNIQUE INDEX [I_Z12] ON [Z12]([POLZ12],[LINZ12])"
        Sql(Instruc, "", False, True)

        ' Z13 uses the same column names and types as Z11, with the suffix changed to Z13, and
        ' gets the same single-column unique key below.
        Instruc = "CREATE TABLE Z13 ( PolZ13 DECIMAL,  ClaZ13 CHAR(2),  SerZ13 CHAR(2),  NumZ13 CHAR(10),  CecZ13 DECIMAL,  CepZ13 DECIMAL,  FepZ13 DATE,  FecZ13 DATE,  Cr1Z13 DECIMAL,  Cr2Z13 DECIMAL,  Cr3Z13 DATE,  NomZ13 CHAR(35),  Ap1Z13 CHAR(35),  Ap2Z13 CHAR(35),  DniZ13 CHAR(15),  CpoZ13 CHAR(5),  PobZ13 CHAR(35),  DirZ13 CHAR(35),  PorZ13 CHAR(4),  ViaZ13 CHAR(2),  MunZ13 DECIMAL,  RutZ13 DECIMAL,  EscZ13 CHAR(3),  PisZ13 CHAR(2),  PueZ13 CHAR(3),  BlqZ13 CHAR(4),  UrbZ13 CHAR(35),  EdiZ13 CHAR(35),  TelZ13 CHAR(15),  UsoZ13 CHAR(2),  BotZ13 DECIMAL,  EstZ13 CHAR(1),  FiaZ13 DECIMAL,  FebZ13 DATE,  FidZ13 DECIMAL,  ObsZ13 CHAR(65),  NemZ13 CHAR(20),  CemZ13 CHAR(15),  EmpZ13 CHAR(15),  FeiZ13 CHAR(10),  UniZ13 CHAR(2),  CsiZ13 CHAR(1),  CciZ13 CHAR(1),  CltZ13 CHAR(1),  CldZ13 CHAR(1),  EtfZ13 CHAR(1),  OsiZ13 CHAR(1),  OciZ13 CHAR(1),  PoaZ13 CHAR(8),  FoaZ13 CHAR(10),  TcoZ13 CHAR(5),  CviZ13 CHAR(5),  PtlZ13 CHAR(5),  CloZ13 CHAR(4),  CprZ13 CHAR(2),  NifZ13 CHAR(20),  EmcZ13 CHAR(20),  Ui3Z13 DECIMAL,  k12Z13 DECIMAL,  Ct1Z13 DECIMAL,  Ct2Z13 DECIMAL,  Ct3Z13 DECIMAL,  AutZ13 CHAR(1),  ScoZ13 CHAR(1),  DesZ13 CHAR(1),  CorZ13 CHAR(1),  Ob1Z13 CHAR(65) ) "
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "CREATE UNIQUE INDEX [I_Z13] ON [Z13]([POLZ13])"
        Sql(Instruc, "", False, True)

        ' Z14 mirrors Z12 with the Z14 suffix and is keyed on Pol plus Lin by the index that
        ' follows.
        Instruc = "CREATE TABLE Z14 ( PolZ14 DECIMAL,  LinZ14 DECIMAL,  ClaZ14 CHAR(2),  SerZ14 CHAR(2),  NumZ14 CHAR(7),  Cl1Z14 CHAR(2),  Se1Z14 CHAR(2),  Nu1Z14 CHAR(10),  FecZ14 DATE,  BotZ14 DECIMAL,  FiaZ14 DECIMAL,  FebZ14 DATE,  FidZ14 DECIMAL,  TsuZ14 CHAR(5),  Ud1Z14 DECIMAL,  Ui3Z14 DECIMAL,  K12Z14 DECIMAL,  CsrZ14 CHAR(7),  CcrZ14 CHAR(7),  CltZ14 CHAR(7),  CldZ14 CHAR(7),  OsrZ14 CHAR(7),  OcrZ14 CHAR(7),  EstZ14 CHAR(1) ) "
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "CREATE UNIQUE INDEX [I_Z14] ON [Z14]([POLZ14],[LINZ14])"
        Sql(Instruc, "", False, True)

        ' MiVersion is advanced before VERSION is written. The next step method therefore computes
        ' its target from the new value even if this UPDATE fails while errors are being resumed.
        MiVersion = N_Version
        ' Overwrites the X marker with the plain new number, which is what marks the step as
        ' completed in the database.
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' The only change in this step is a new CIFBCO column on BCO; the version bookkeeping around
    ''' it matches every other step.
    ''' </summary>
    Sub Version_103_104()
        '----------------------SI ES ASI ACTUALIZAMOS 103 -> 104--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean
        Dim Depurar As Boolean

        ' This is the same derivation as every step: "01103" gives Mid = "103", Ocurre = 104 and
        ' N_Version = "01104".
        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' If a rerun finds the column already present, the database rejects this ALTER. The method
        ' only gets past that point when Iniciando7 has enabled Resume Next.
        Instruc = "ALTER TABLE BCO ADD CIFBCO CHAR(15)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        MiVersion = N_Version
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds an IVG column to both CO1 and PA1. Each is a separate statement, so when errors are
    ''' being resumed a failure on one table does not stop the other.
    ''' </summary>
    Sub Version_102_103()
        '----------------------SI ES ASI ACTUALIZAMOS 102 -> 103--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean
        Dim Depurar As Boolean

        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Both new columns are DECIMAL with no default, so existing rows in CO1 and PA1 are left
        ' without a value in them.
        Instruc = "ALTER TABLE CO1 ADD IVGCO1 DECIMAL"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE PA1 ADD IVGPA1 DECIMAL"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        MiVersion = N_Version
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds LOT columns to CLG and POG, which exist only once the 97 -&gt; 98 and 98 -&gt; 99 steps
    ''' have created them.
    ''' </summary>
    Sub Version_101_102()
        '----------------------SI ES ASI ACTUALIZAMOS 101 -> 102--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean
        Dim Depurar As Boolean

        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' If CLG does not exist yet, this ALTER fails. With Iniciando7 set it is skipped, and
        ' VERSION still moves to the new number without the column.
        Instruc = "ALTER TABLE CLG ADD LOTCLG CHAR(20)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE POG ADD LOTPOG CHAR(20)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        MiVersion = N_Version
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds LOTETX to ETX with the same CHAR(20) width as the LOT columns added to CLG and POG in
    ''' the following step.
    ''' </summary>
    Sub Version_100_101()
        '----------------------SI ES ASI ACTUALIZAMOS 100 -> 101--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean
        Dim Depurar As Boolean

        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        ' For example, "01100" gives Mid = "100", Ocurre = 101 and N_Version = "01101".
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Instruc = "ALTER TABLE ETX ADD LOTETX CHAR(20)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        MiVersion = N_Version
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Data-only step with no schema change: it fills blank USUPAR values in PAR with 'XTODOS'.
    ''' </summary>
    Sub Version_99_100()
        '----------------------SI ES ASI ACTUALIZAMOS 99 -> 100--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean
        Dim Depurar As Boolean

        ' This step is where the number reaches three digits: "01099" gives Mid = "099", Val = 99,
        ' Ocurre = 100, and Format with "000" yields N_Version = "01100".
        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' IS NULL is needed because comparisons with '' or ' ' never match a NULL value in SQL.
        Instruc = "UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR IS NULL) "
        Sql(Instruc, "", False, True)


        Instruc = "UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR = '') "
        Sql(Instruc, "", False, True)

        Instruc = "UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR = ' ') "
        Sql(Instruc, "", False, True)

        ' Compares after trimming trailing spaces, so values made of any number of spaces are
        ' covered as well.
        Instruc = "UPDATE PAR SET USUPAR = 'XTODOS' WHERE RTRIM(USUPAR) = '' "
        Sql(Instruc, "", False, True)

        MiVersion = N_Version
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Creates POG with the same column layout as CLG from the 97 -&gt; 98 step, keyed on PROPOG
    ''' and ARTPOG instead of CLICLG and ARTCLG.
    ''' </summary>
    Sub Version_98_99()
        '----------------------SI ES ASI ACTUALIZAMOS 98 -> 99--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean
        Dim Depurar As Boolean

        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Instruc = "CREATE TABLE POG ( PROPOG DECIMAL,  ARTPOG CHAR(15),  AVIPOG MEMO   ,  FVEPOG DATE   ,  FFUPOG DATE   ,  FURPOG DATE   ,  GARPOG CHAR(1),  MANPOG CHAR(1),  FMAPOG DATE   ,  MGAPOG DECIMAL,  MREPOG DECIMAL ) "
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        ' Allows one row per PROPOG/ARTPOG pair; the unique index rejects a duplicate pair.
        Instruc = "CREATE UNIQUE INDEX [I_POG] ON [POG]([PROPOG],[ARTPOG])"
        Sql(Instruc, "", False, True)

        MiVersion = N_Version
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The largest step: it creates CLG with its unique index, adds REVART to ART, then adds
    ''' fourteen columns to ENV, one ALTER at a time.
    ''' </summary>
    Sub Version_97_98()
        '----------------------SI ES ASI ACTUALIZAMOS 97 -> 98--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean
        Dim Depurar As Boolean

        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        Instruc = "CREATE TABLE CLG ( CLICLG DECIMAL,  ARTCLG CHAR(15),  AVICLG MEMO   ,  FVECLG DATE   ,  FFUCLG DATE   ,  FURCLG DATE   ,  GARCLG CHAR(1),  MANCLG CHAR(1),  FMACLG DATE   ,  MGACLG DECIMAL,  MRECLG DECIMAL ) "
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        ' Allows one row per CLICLG/ARTCLG pair. If the CREATE TABLE above was skipped under
        ' Resume Next, this index statement is also attempted on whatever CLG already exists.
        Instruc = "CREATE UNIQUE INDEX [I_CLG] ON [CLG]([CLICLG],[ARTCLG])"
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ART ADD REVART DECIMAL"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        ' Each ENV column has its own ALTER. With Resume Next active, a column that already exists
        ' from an interrupted run is skipped without blocking the rest.
        Instruc = "ALTER TABLE ENV ADD CIFENV CHAR(15)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD TE1ENV CHAR(15)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD TE2ENV CHAR(15)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD TE3ENV CHAR(15)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD TE4ENV CHAR(15)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD TT1ENV CHAR(20)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD TT2ENV CHAR(20)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD TT3ENV CHAR(20)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD TT4ENV CHAR(20)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD DIRENV CHAR(35)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD CPOENV CHAR(5)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD POBENV CHAR(35)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        Instruc = "ALTER TABLE ENV ADD PROENV CHAR(15)"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        ' AVIENV uses the MEMO type, the same as the AVI columns of CLG and POG, and like the
        ' other ALTERs it passes through Arregla_Sql before reaching Sql.
        Instruc = "ALTER TABLE ENV ADD AVIENV MEMO "
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)

        MiVersion = N_Version
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds NSEART to ART and sets it to 0 on every existing row, so articles present at upgrade
    ''' time start at 0 rather than empty.
    ''' </summary>
    Sub Version_96_97()

        '----------------------SI ES ASI ACTUALIZAMOS 96 -> 97--------------------------------
        Dim N_Version As String
        Dim Ocurre As Integer
        Dim Instruc As String
        Dim Ejercicio As String
        Dim Bien As Boolean

        ' For example, "01096" gives Mid = "096", Ocurre = 97 and N_Version = "01097".
        Ocurre = Val(Mid(MiVersion, 3, 3)) + 1
        N_Version = Mid(MiVersion, 1, 2) & Format(Ocurre, "000")


        Instruc = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" 'para reensayar la actualizacion si se ha caido en la misma

        Sql(Instruc, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & N_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & N_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Instruc = "ALTER TABLE ART ADD NSEART DECIMAL"
        Instruc = Arregla_Sql(Instruc)
        Sql(Instruc, "", False, True)


        ' There is no WHERE clause, so every row is rewritten. That includes rows holding a value
        ' if the step is re-run after an interruption.
        Instruc = "UPDATE ART SET NSEART = 0"
        Sql(Instruc, "", False, True)

        ' As in every step, MiVersion must hold the new number before the next step method runs,
        ' since that method derives its own target from it.
        MiVersion = N_Version
        Instruc = "UPDATE VERSION SET VER = '" & N_Version & "'"
        Sql(Instruc, "", False, True)
        Abriendo.Text = "Nueva versión " & N_Version & " actualizada"
        Application.DoEvents()
    End Sub

End Class
