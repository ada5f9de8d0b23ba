' Upgrades the database schema one version at a time, from 182 through 191. Every Version_ sub
' follows the same sequence: it derives the next version string from MiVersion, writes the current
' version with an "X" prefix into the VERSION table, reports progress through Depura and the
' Abriendo label, runs its own statements through Datos.Sql, and then stores the new version in
' both MiVersion and VERSION. No sub checks that MiVersion matches the number in its name; each
' one simply adds one to whatever MiVersion holds, so the subs must be called in ascending order.
' MiVersion, Iniciando7, Glo_Catalogo and Abriendo are shared by all of them.
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Management
Imports Microsoft.PointOfService
Imports System.Windows.Forms
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_190_191()

        Dim NuevaVersion As String, NewVer As Integer
        ' Characters 3 to 5 of MiVersion are read as a number and incremented, and the first two
        ' characters are kept. For example "AB190" gives 190 + 1 = 191, so NuevaVersion becomes
        ' "AB191". If those characters are not numeric, Val returns 0 and the result ends in
        ' "001". From 999 the result is "AB1000", because "000" pads to at least three digits but
        ' never truncates.
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        ' The "X" prefix is written before any schema change. It is replaced only by the final
        ' UPDATE, so a run that stops with an error part-way leaves the prefixed value in VERSION.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        ' DoEvents lets the wait cursor and the new label text appear before the blocking SQL
        ' calls start.
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' When Iniciando7 is true, On Error Resume Next stays active for the rest of the sub, so a
        ' failing statement is skipped and the upgrade still reaches the version update. Otherwise
        ' the first error leaves the sub before MiVersion and VERSION are advanced.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' The column is added through Arregla_Sql, whereas the VERSION updates go to Datos.Sql
        ' directly.
        Dim Mi_Comando As String

        '      Partes Cas
        Mi_Comando = "ALTER TABLE DDCTC ADD CANDDCTC INT" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)


#Disable Warning BC42353 ' La función 'Version_190_191' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        ' MiVersion is updated in memory before the table write, because the next upgrade sub
        ' derives its own target from this value.
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_190_191' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        ' This overwrites the "X"-prefixed marker written at the start, which records that this
        ' step finished.
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Same sequence as Version_190_191, here adding a retention amount column to four tables.
    ''' </summary>
    Public Sub Version_189_190()

        Dim NuevaVersion As String, NewVer As Integer
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Mi_Comando As String

        '      Retenciones
        Mi_Comando = "ALTER TABLE Crc ADD RetenCrc DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' Each table gets its own statement, so under Resume Next a failure on one table does not
        ' stop the columns being added to the rest.
        Mi_Comando = "ALTER TABLE Cpc ADD RetenCpc DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE Cac ADD RetenCac DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE Cfc ADD RetenCfc DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)

#Disable Warning BC42353 ' La función 'Version_189_190' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        ' Must come before Version_190_191 runs, because that sub derives 191 from this value.
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_189_190' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds a date column to CRC and reshapes two CDCTC columns created by Version_187_188.
    ''' </summary>
    Public Sub Version_188_189()

        Dim NuevaVersion As String, NewVer As Integer
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Mi_Comando As String

        '        Canceladas
        Mi_Comando = "ALTER TABLE CRC ADD FECCANCRC DATE" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' These two drops remove the SUMPORCDCTC and IMPPORCDCTC columns that Version_187_188
        ' added. Running both subs in order therefore leaves CDCTC with SUMAPCDCTC and IMPOPCDCTC
        ' instead.
        Mi_Comando = "ALTER TABLE CDCTC DROP COLUMN SUMPORCDCTC" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE CDCTC DROP COLUMN IMPPORCDCTC" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' The replacements keep the same types as the dropped columns, CHAR(1) and DECIMAL, under
        ' new names, so any values held in the old columns are not carried over.
        Mi_Comando = "ALTER TABLE CDCTC ADD SUMAPCDCTC CHAR(1)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE CDCTC ADD IMPOPCDCTC DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)

#Disable Warning BC42353 ' La función 'Version_188_189' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_188_189' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds an Ori column to the four detail tables DRC, DPC, DAC and DFC, plus two CDCTC columns.
    ''' </summary>
    Public Sub Version_187_188()

        Dim NuevaVersion As String, NewVer As Integer
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Mi_Comando As String

        '       Partes Cas
        Mi_Comando = "ALTER TABLE DRC ADD OriDrc DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' Each column name follows its table's name, as in OriDrc on DRC, and every table gets its
        ' own statement.
        Mi_Comando = "ALTER TABLE DPC ADD OriDpc DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE DAC ADD OriDac DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE DFC ADD OriDfc DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' These two CDCTC columns exist only between versions 188 and 189, because Version_188_189
        ' drops them.
        Mi_Comando = "ALTER TABLE CDCTC ADD SUMPORCDCTC CHAR(1)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE CDCTC ADD IMPPORCDCTC DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)

#Disable Warning BC42353 ' La función 'Version_187_188' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_187_188' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Changes rows in the PAR parameter table instead of the schema.
    ''' </summary>
    Public Sub Version_186_187()

        Dim NuevaVersion As String, NewVer As Integer
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Mi_Comando As String

        '      Configuraciones por versiones
        Mi_Comando = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('LISTPVSN','XTODOS','S','Listar ticket al finalizar (S/N)')" : Datos.Sql(Mi_Comando, "", False, True)
        ' These statements go to Datos.Sql directly, without Arregla_Sql. Neither insert checks
        ' whether the code already exists, so a repeated run relies on PAR's own constraints, or
        ' on Resume Next, to deal with duplicates.
        Mi_Comando = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('VISCOM','XTODOS','1','Puerto Comm del visor')" : Datos.Sql(Mi_Comando, "", False, True)
        ' No USUPAR condition is given, so the LISTPVAUT parameter is removed for every user
        ' value, not only XTODOS.
        Mi_Comando = "DELETE FROM PAR WHERE CODPAR = 'LISTPVAUT'" : Datos.Sql(Mi_Comando, "", False, True)

#Disable Warning BC42353 ' La función 'Version_186_187' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_186_187' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds one DECIMAL column, COSCFA, to CFA, the only change in this step.
    ''' </summary>
    Public Sub Version_185_186()

        Dim NuevaVersion As String, NewVer As Integer
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Mi_Comando As String

        '      Coste mercancia facturada
        Mi_Comando = "ALTER TABLE CFA ADD COSCFA DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)

#Disable Warning BC42353 ' La función 'Version_185_186' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        ' MiVersion moves to the new value even if the ALTER was skipped under Resume Next.
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_185_186' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds columns to the detail tables and ARL and creates two new tables, CLP and PRP, with
    ''' matching layouts.
    ''' </summary>
    Public Sub Version_184_185()

        Dim NuevaVersion As String, NewVer As Integer
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Mi_Comando As String

        ' Each of the four detail tables receives a CHAR(15) column named after its table, using
        ' the same pattern as the Ori columns added by Version_187_188.
        Mi_Comando = "ALTER TABLE DRC ADD Lo1Drc CHAR(15)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE DPC ADD Lo1Dpc CHAR(15)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE DAC ADD Lo1Dac CHAR(15)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE DFC ADD Lo1Dfc CHAR(15)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE ARL ADD UPCARL DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' The statement text ends with trailing spaces and is passed through Arregla_Sql on the
        ' next line before it runs.
        Mi_Comando = "CREATE TABLE CLP ( CLICLP DECIMAL,  CODCLP INT,  PERCLP CHAR(40) ,  CARCLP CHAR(40) ,  DEPCLP CHAR(40) ,  TE1CLP CHAR(15) ,  TE2CLP CHAR(15) ,  TE3CLP CHAR(15) ,  OBSCLP MEMO ,  EMACLP CHAR(40) )  "
        Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' The unique index is sent without Arregla_Sql and requires each pair of CLICLP and CODCLP
        ' to be unique. It can only succeed after the CREATE TABLE above. If CLP already exists
        ' with duplicate pairs, the index creation fails, and is skipped when Resume Next is
        ' active.
        Datos.Sql("CREATE UNIQUE INDEX [I_CLP] ON [CLP]([CLICLP],[CODCLP])", "", False, True)
        ' PRP repeats the CLP layout with PRO in place of CLI as the first key column, and it gets
        ' the same kind of unique two-column index.
        Mi_Comando = "CREATE TABLE PRP ( PROPRP DECIMAL,  CODPRP INT,  PERPRP CHAR(40) ,  CARPRP CHAR(40) ,  DEPPRP CHAR(40) ,  TE1PRP CHAR(15) ,  TE2PRP CHAR(15) ,  TE3PRP CHAR(15) ,  OBSPRP MEMO ,  EMAPRP CHAR(40) )  "
        Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Datos.Sql("CREATE UNIQUE INDEX [I_PRP] ON [PRP]([PROPRP],[CODPRP])", "", False, True)

#Disable Warning BC42353 ' La función 'Version_184_185' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_184_185' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Widens a CFA text column and adds three sets of five numbered columns to FPA.
    ''' </summary>
    Public Sub Version_183_184()

        Dim NuevaVersion As String, NewVer As Integer
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Mi_Comando As String

        ' Converting TXTCFA to MEMO changes the type of an existing column instead of adding one.
        ' It goes through Arregla_Sql like the other statements.
        Mi_Comando = "ALTER TABLE CFA ALTER COLUMN TXTCFA MEMO" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' The price slots PVT1 to PVT5 are DECIMAL, EVT1 to EVT5 are CHAR(1), and DVT1 to DVT5 are
        ' INT. Each slot number appears once in each of the three groups.
        Mi_Comando = "ALTER TABLE FPA ADD PVT1FPA DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD PVT2FPA DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD PVT3FPA DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD PVT4FPA DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD PVT5FPA DECIMAL" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD EVT1FPA CHAR(1)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD EVT2FPA CHAR(1)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD EVT3FPA CHAR(1)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD EVT4FPA CHAR(1)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD EVT5FPA CHAR(1)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD DVT1FPA INT" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD DVT2FPA INT" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD DVT3FPA INT" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD DVT4FPA INT" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        Mi_Comando = "ALTER TABLE FPA ADD DVT5FPA INT" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)

#Disable Warning BC42353 ' La función 'Version_183_184' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_183_184' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds INVMODE to MODE and fills it in for the rows that already exist.
    ''' </summary>
    Public Sub Version_182_183()

        Dim NuevaVersion As String, NewVer As Integer
        NewVer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format$(NewVer, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Mi_Comando As String

        ' The ALTER must run before the UPDATE on the next line, because that UPDATE refers to the
        ' new column.
        Mi_Comando = "ALTER TABLE MODE ADD INVMODE CHAR(1)" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)
        ' With no WHERE clause, every existing MODE row is set to 'N'. A repeated run of this step
        ' would overwrite any values changed since.
        Mi_Comando = "UPDATE MODE SET INVMODE = 'N'" : Datos.Sql(Arregla_Sql(Mi_Comando), "", False, True)

#Disable Warning BC42353 ' La función 'Version_182_183' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        ' This is the first step in the sequence, so the value set here is the one Version_183_184
        ' increments.
        MiVersion = NuevaVersion
#Enable Warning BC42353 ' La función 'Version_182_183' puede devolver un valor (en cuanto se declara el tipo que devuelve)
        Datos.Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'")

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
