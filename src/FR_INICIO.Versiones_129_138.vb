' Database upgrade steps for the startup form, each advancing the stored schema version by exactly
' one. Every method follows the same path: it derives the next version from MiVersion, writes the
' current one back with an X prefix, shows progress, runs its table, column or index statements
' through Sql, then writes the plain new version and updates MiVersion. The target number comes
' from MiVersion rather than from the method name. So the methods must run in ascending order,
' each only after the previous one has advanced MiVersion. Some statements depend on Empresa, so
' the resulting schema can differ between installations.
Imports System.Data.OleDb
Imports System.ServiceProcess

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_137_138()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ' Characters 3 to 5 of MiVersion are the counter and the first two are kept as a prefix,
        ' e.g. "01137" gives Val("137") + 1 = 138 and ver = "01" & "138" = "01138".
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        ' Until the final UPDATE runs, the stored version reads as X followed by the old number,
        ' so a run that stops partway leaves that marked value in the table.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        ' The label text and the wait cursor are set before DoEvents so the form repaints before
        ' the SQL statements block the UI thread.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        ' Errors are skipped only when Iniciando7 is true. The handler then stays active for the
        ' rest of the method, so a failing statement, such as a table or index that already
        ' exists, does not stop the later ones. Otherwise the first error leaves the method before
        ' the version is written.
        If Iniciando7 Then On Error Resume Next
        Dim a As String
        a = "CREATE TABLE CCO ( CODCCO CHAR(4),  DESCCO CHAR(35),  OBSCCO MEMO,  PATCCO CHAR(10),  NIVCCO DECIMAL )  "
        Sql(Arregla_Sql(a), "")
        ' Index statements with bracketed names are sent to Sql as written, while statements
        ' carrying column types pass through Arregla_Sql first.
        a = "CREATE UNIQUE INDEX [I_CCO] ON [CCO]([CODCCO])"
        Sql(a, "")

        'Actualizo el número de versión
        MiVersion = ver
        ' MiVersion is assigned before this UPDATE, so a following upgrade method computes its
        ' target from the new number even though it reads no value back from the table.
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_136_137()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim a As String
        ' Each new OPE column is added in its own statement, so when errors are being skipped, one
        ' column that fails does not prevent the others.
        a = "ALTER TABLE OPE ADD IN1OPE DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE OPE ADD IN2OPE DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE OPE ADD IN3OPE DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE OPE ADD IN4OPE DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE OPE ADD CN1OPE CHAR(10)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE OPE ADD CN2OPE CHAR(10)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE OPE ADD CN3OPE CHAR(10)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE OPE ADD CN4OPE CHAR(10)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE OPE ADD CN5OPE CHAR(10)"
        Sql(Arregla_Sql(a), "")

        'Actualizo el número de versión
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_135_136()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim a As String
        ' The same HOF column is added to the four tables CRC, CPC, CAC and CFC, each with its own
        ' table-specific suffix.
        a = "ALTER TABLE CRC ADD HOFCRC DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CPC ADD HOFCPC DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CAC ADD HOFCAC DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CFC ADD HOFCFC DECIMAL"
        Sql(Arregla_Sql(a), "")

        'Actualizo el número de versión
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_134_135()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim a As String
        a = "ALTER TABLE BCO ADD NORBCO DECIMAL"
        Sql(Arregla_Sql(a), "")
        ' Existing BCO rows get 0 in the new NORBCO column instead of being left empty.
        a = "UPDATE BCO SET NORBCO = 0"
        Sql(a, "")
        a = "CREATE TABLE COP ( BDECOP CHAR(12),  NUMCOP DECIMAL,  FECCOP DATE )  "
        Sql(Arregla_Sql(a), "")
        a = "CREATE UNIQUE INDEX [I_COP] ON [COP]([BDECOP],[NUMCOP])"
        Sql(a, "")
        ' DOP rows carry BDEDOP and NUMDOP, the same two values that form the unique key of COP,
        ' and DOP's unique index below extends that pair with four more columns.
        a = "CREATE TABLE DOP (  DOCDOP CHAR(3),  TIPDOP CHAR(1),  CDPDOP DECIMAL,  NRCDOP DECIMAL,  VTODOP DATE,  FPADOP DECIMAL,  PRODOP DECIMAL,  NOMDOP CHAR(60),  PLADOP CHAR(60),  JUSDOP CHAR(20),  CLADOP CHAR(20),  IMPDOP DECIMAL,  BDEDOP CHAR(12),  NUMDOP DECIMAL,  LINDOP DECIMAL,  AUTDOP CHAR(1) ) "
        Sql(Arregla_Sql(a), "")
        a = "CREATE UNIQUE INDEX [I_DOP] ON [DOP]([BDEDOP],[NUMDOP],[DOCDOP],[TIPDOP],[CDPDOP],[NRCDOP])"
        Sql(a, "")

        'Actualizo el número de versión
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_133_134()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim a As String
        ' The ART column is added only when either Empresa check passes, so installations without
        ' it keep an ART table without FELART.
        If Empresa("INMOB") Or Empresa("AIG") Then a = "ALTER TABLE ART ADD FELART DATE" : Sql(Arregla_Sql(a), "")
        ' This is the same four-table pattern as the HOF upgrade, here adding a GAR column to CRC,
        ' CPC, CAC and CFC.
        a = "ALTER TABLE CRC ADD GARCRC DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CPC ADD GARCPC DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CAC ADD GARCAC DECIMAL"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CFC ADD GARCFC DECIMAL"
        Sql(Arregla_Sql(a), "")
        ' A43 is created with a single-column unique index on CODA43, so each code may appear only
        ' once.
        a = "CREATE TABLE A43 ( CODA43 DECIMAL,  CUEA43 CHAR(10),  FECA43 DATE,  FEVA43 DATE,  CP1A43 CHAR(10),  CP2A43 CHAR(10),  DOHA43 CHAR(1),  IMPA43 DECIMAL,  JUSA43 CHAR(20),  RE1A43 CHAR(20),  RE2A43 CHAR(20),  PUNA43 CHAR(1),  TIPA43 CHAR(1),  ASIA43 DECIMAL,  LINA43 DECIMAL )  "
        Sql(Arregla_Sql(a), "")
        a = "CREATE UNIQUE INDEX [I_A43] ON [A43]([CODA43])"
        Sql(a, "")

        'Actualizo el número de versión
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_132_133()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim a As String
        ' All eight ART columns depend on this Empresa condition. Installations failing it still
        ' advance to the new version number without these columns.
        If Empresa("INMOB") Or Empresa("AIG") Then
            a = "ALTER TABLE ART ADD CL1ART DECIMAL"
            Sql(Arregla_Sql(a), "")
            a = "ALTER TABLE ART ADD CL2ART DECIMAL"
            Sql(Arregla_Sql(a), "")
            a = "ALTER TABLE ART ADD CM1ART DECIMAL"
            Sql(Arregla_Sql(a), "")
            a = "ALTER TABLE ART ADD CM2ART DECIMAL"
            Sql(Arregla_Sql(a), "")
            a = "ALTER TABLE ART ADD POBART CHAR(35)"
            Sql(Arregla_Sql(a), "")
            a = "ALTER TABLE ART ADD LTAART CHAR(1)"
            Sql(Arregla_Sql(a), "")
            a = "ALTER TABLE ART ADD LTBART CHAR(1)"
            Sql(Arregla_Sql(a), "")
            a = "ALTER TABLE ART ADD BCOART CHAR(65)"
            Sql(Arregla_Sql(a), "")
        End If

        'Actualizo el número de versión
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_131_132()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim a As String
        'Nuevos datos en AGE
        a = "ALTER TABLE AGE ADD ENTAGE CHAR(4)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE AGE ADD SUCAGE CHAR(4)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE AGE ADD DIGAGE CHAR(4)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE AGE ADD CCBAGE CHAR(10)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE AGE ADD TE1AGE CHAR(15)"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE AGE ADD AVIAGE MEMO"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE AGE ADD PERAGE CHAR(25)"
        Sql(Arregla_Sql(a), "")

        'Actualizo el número de versión
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_130_131()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim a As String
        'Nuevos datos en CAR
        a = "ALTER TABLE CAR ADD FLICAR DATE"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CO1 DROP COLUMN PAGCO1"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE PA1 DROP COLUMN PAGPA1"
        Sql(Arregla_Sql(a), "")

        'Actualizo el número de versión
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_129_130()
        Dim ver As String
        Dim ver_, ActualizaIni As Integer
        ver_ = Val(Mid$(MiVersion, 3, 3)) + 1
        ver = Mid$(MiVersion, 1, 2) & Format(ver_, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim a As String
        ' SRECO1 is rebuilt as CHAR(20) in four steps: copy into the temporary XXXCO1, drop the
        ' old column, re-add it wider, then copy back. The copy must come before the drop, or the
        ' values are lost.
        a = "ALTER TABLE CO1 ADD XXXCO1 CHAR(10)"
        Sql(Arregla_Sql(a), "")
        a = "UPDATE CO1 SET XXXCO1 = SRECO1"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CO1 DROP COLUMN SRECO1"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE CO1 ADD SRECO1 CHAR(20)"
        Sql(Arregla_Sql(a), "")
        a = "UPDATE CO1 SET SRECO1 = XXXCO1"
        Sql(Arregla_Sql(a), "")
        ' The temporary column is dropped only after its values have been copied back into the
        ' widened SRECO1.
        a = "ALTER TABLE CO1 DROP COLUMN XXXCO1"
        Sql(Arregla_Sql(a), "")

        ' PA1 gets the same widening of SREPA1 to CHAR(20), using the temporary XXXPA1 column in
        ' the same order.
        a = "ALTER TABLE PA1 ADD XXXPA1 CHAR(10)"
        Sql(Arregla_Sql(a), "")
        a = "UPDATE PA1 SET XXXPA1 = SREPA1"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE PA1 DROP COLUMN SREPA1"
        Sql(Arregla_Sql(a), "")
        a = "ALTER TABLE PA1 ADD SREPA1 CHAR(20)"
        Sql(Arregla_Sql(a), "")
        a = "UPDATE PA1 SET SREPA1 = XXXPA1"
        Sql(Arregla_Sql(a), "")
        ' If an earlier step failed with errors being skipped, this drop still runs, even if the
        ' copy back did not happen.
        a = "ALTER TABLE PA1 DROP COLUMN XXXPA1"
        Sql(Arregla_Sql(a), "")

        'Actualizo el número de versión
        MiVersion = ver
        ' The plain new version replaces the X-marked value written at the start, which marks this
        ' step as finished in the table.
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "")
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        Application.DoEvents()
    End Sub


End Class
