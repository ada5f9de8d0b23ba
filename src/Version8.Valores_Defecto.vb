' Creates SQL Server default objects and binds them, column by column, to many tables reached
' through Datos. It first removes every margin default from ART: default constraints, bound
' defaults and the DEF_MARGEN1–6 objects. It then recreates DEF_MARGEN objects from the DEFMGnART
' parameters. Next it creates the shared value defaults (zero, blank, single letters, zero-padded
' strings) where they are missing and binds them with sp_bindefault, either in literal statements
' or in loops that build numbered column names. Some tables are skipped when Se_Sustituye_Tabla
' reports them, in places only when Haz_Susti_Tablas is also set. Every default must exist before
' it is bound, and margin columns must be unbound before their defaults are dropped.
Partial Module Version8

    ''' <summary>
    ''' Takes no arguments and returns nothing; all of its effect is on the database schema through
    ''' Datos.Sql and on the Avisa_Error flag. Most steps check whether an object exists before
    ''' creating it, or rebind a default that may already be bound, so a second run finds the
    ''' objects the first run made. The four-argument Datos.Sql calls are confined to the margin
    ''' cleanup and the margin binds.
    ''' </summary>
    Private Sub Valores_Defecto()

        ' Holds only the result of the margin constraint lookup; it is not reused after that loop.
        Dim ds As DataSet
        ' Gate flag reused for three tables (ART, ARA, PRM). It is reset to True before each gate,
        ' so a False left by one table cannot carry over and suppress the binds of the next.
        Dim i As Boolean
        ' Passed as the third argument of every four-argument Datos.Sql call in this method; it is
        ' not assigned anywhere in this method.
        Dim f As Boolean
        ' Holds the margin default value for the current pass of the DEF_MARGEN loop, after commas
        ' have been turned into dots.
        Dim n As String

        'Margenes
        ds = Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE XTYPE = 'D' AND PARENT_OBJ = OBJECT_ID('ART') AND NAME LIKE '%MG%ART%'")
        ' With no matching constraints the table is empty and nothing is dropped. Each row's first
        ' column is the constraint name, concatenated directly into the ALTER TABLE statement.
        For Each dr As DataRow In ds.Tables(0).Rows
            Datos.Sql("ALTER TABLE ART DROP CONSTRAINT " & dr.Item(0), "", f, False)
        Next
        ' Unbinds any default object from each of the six margin columns. This must happen before
        ' the DROP DEFAULT statements below, because SQL Server refuses to drop a default that is
        ' still bound to a column.
        Datos.Sql("EXEC SP_UNBINDEFAULT 'ART.MG1ART'", "", f, False)
        Datos.Sql("EXEC SP_UNBINDEFAULT 'ART.MG2ART'", "", f, False)
        Datos.Sql("EXEC SP_UNBINDEFAULT 'ART.MG3ART'", "", f, False)
        Datos.Sql("EXEC SP_UNBINDEFAULT 'ART.MG4ART'", "", f, False)
        Datos.Sql("EXEC SP_UNBINDEFAULT 'ART.MG5ART'", "", f, False)
        Datos.Sql("EXEC SP_UNBINDEFAULT 'ART.MG6ART'", "", f, False)

        ' Each drop is guarded by an existence check on SYSOBJECTS. A database that never had a
        ' given DEF_MARGEN object, or has already lost it, runs through without a missing-object
        ' error.
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_MARGEN' AND TYPE = 'D') DROP DEFAULT DEF_MARGEN")
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_MARGEN1' AND TYPE = 'D') DROP DEFAULT DEF_MARGEN1")
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_MARGEN2' AND TYPE = 'D') DROP DEFAULT DEF_MARGEN2")
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_MARGEN3' AND TYPE = 'D') DROP DEFAULT DEF_MARGEN3")
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_MARGEN4' AND TYPE = 'D') DROP DEFAULT DEF_MARGEN4")
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_MARGEN5' AND TYPE = 'D') DROP DEFAULT DEF_MARGEN5")
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_MARGEN6' AND TYPE = 'D') DROP DEFAULT DEF_MARGEN6")
        ' Rebuilds DEF_MARGEN1 to DEF_MARGEN6 from parameters named by their number. For example,
        ' n6 = 3 reads parameter DEFMG3ART.
        For n6 As Short = 1 To 6
            ' A comma in the parameter is replaced by a dot before the value is tested and used,
            ' so a stored value of 12,5 becomes 12.5. The SQL literal built below then carries the
            ' dot form.
            n = Comun_Publico.Cadena(Replace(Comun_Publico.Par("DEFMG" & n6 & "ART"), ",", "."))
            ' The plain And evaluates both IsNumeric and the Nada check on every pass. When the
            ' test fails, no DEF_MARGEN object with that number is created on this run, because
            ' the old one was dropped above. The matching margin bind further down then refers to
            ' a default that does not exist.
            If IsNumeric(n) And Not Comun_Publico.Nada(n, False) Then
                ' The value is written as a quoted literal. With n6 = 3 and n = 12.5 the statement
                ' is CREATE DEFAULT DEF_MARGEN3 AS '12.5'.
                Datos.Sql("CREATE DEFAULT DEF_MARGEN" & n6 & " AS '" & n & "'")
            End If
        Next

        ' From here on every statement runs with Avisa_Error already True. The margin cleanup and
        ' re-creation above run with whatever value the flag had on entry. The method never resets
        ' the flag, so it is still True after return.
        Avisa_Error = True

        ' Only DEF_CERO is checked here. When it exists, DEF_BLANCO and DEF_P are assumed to exist
        ' as well and are not created. When it is missing, all three are created together.
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_CERO' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then
            Datos.Sql("CREATE DEFAULT DEF_CERO AS '0'")
            Datos.Sql("CREATE DEFAULT DEF_BLANCO AS ''")
            Datos.Sql("CREATE DEFAULT DEF_P AS 'P'")
        End If
        ' Each of the remaining shared defaults has its own existence check, so any one that is
        ' missing gets created without touching the others. All of them must exist before the
        ' binding section, since sp_bindefault needs an existing default object.
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_U' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_U AS 'U'")
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_UNO' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_UNO AS '1'")
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_S' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_S AS 'S'")
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_X' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_X AS 'X'")
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_N' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_N AS 'N'")
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_A' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_A AS 'A'")
        ' DEF_3CEROS, DEF_4CEROS and DEF_5CEROS hold zero-padded character strings ('000', '0000',
        ' '00000'), not numbers. They suit character columns that expect fixed-width codes.
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_3CEROS' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_3CEROS AS '000'")
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_4CEROS' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_4CEROS AS '0000'")
        If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_5CEROS' AND XTYPE = 'D'").Tables(0).Rows.Count = 0 Then Datos.Sql("CREATE DEFAULT DEF_5CEROS AS '00000'")

        ' AndAlso skips the Se_Sustituye_Tabla call entirely when Haz_Susti_Tablas is False. In
        ' that case ART is always bound here, whatever Se_Sustituye_Tabla would report.
        i = True
        If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("ART") Then i = False
        If i Then
            ' Binding a default to a column that already has one bound replaces the earlier
            ' binding. Because of that, these statements can run on a database that already
            ' carries them.
            Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'ART.DESART'")

            Datos.Sql("exec SP_BINDEFAULT DEF_S,'ART.INVART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_U,'ART.MEDART'")

            Datos.Sql("exec SP_BINDEFAULT DEF_S,'ART.DTCART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_S,'ART.DTPART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_S,'ART.TARART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_S,'ART.IMPART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'ART.CATART'")

            Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'ART.EANART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'ART.CO1ART'")

            Datos.Sql("exec SP_BINDEFAULT DEF_N,'ART.ISNART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_N,'ART.ESTART'")
            ' Builds ten column names from LT0ART to LT9ART. For example, i1 = 4 gives
            ' 'ART.LT4ART'.
            For i1 As Short = 0 To 9
                Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'ART.LT" & i1 & "ART'")
            Next
            Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'ART.DENUNMART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'ART.UNCART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'ART.UNPART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'ART.UNMART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'ART.IVAART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'ART.FAMART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.HORART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.UC1ART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.PSCART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.PSPART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.UPVART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.PMVART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.UPCART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.PMCART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.SALART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.ENTART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.UVAART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.TVAART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.UCAART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ART.TCAART'")
            ' These margin binds use the four-argument Datos.Sql form, like the cleanup at the
            ' top, unlike the other ART binds in this block. Each binds the DEF_MARGEN object with
            ' the same number as the column. That object exists only if its parameter passed the
            ' numeric check above.
            Datos.Sql("exec SP_BINDEFAULT DEF_MARGEN1,'ART.MG1ART'", "", f, False)
            Datos.Sql("exec SP_BINDEFAULT DEF_MARGEN2,'ART.MG2ART'", "", f, False)
            Datos.Sql("exec SP_BINDEFAULT DEF_MARGEN3,'ART.MG3ART'", "", f, False)
            Datos.Sql("exec SP_BINDEFAULT DEF_MARGEN4,'ART.MG4ART'", "", f, False)
            Datos.Sql("exec SP_BINDEFAULT DEF_MARGEN5,'ART.MG5ART'", "", f, False)
            Datos.Sql("exec SP_BINDEFAULT DEF_MARGEN6,'ART.MG6ART'", "", f, False)
        End If

        ' Unlike the ART gate, these checks call Comun_Publico.Se_Sustituye_Tabla without
        ' consulting Haz_Susti_Tablas. The CLI and PRO checks are repeated on each of the ten
        ' passes, giving twenty calls. For example, i1 = 7 binds 'CLI.LT7CLI' and 'PRO.LT7PRO'.
        For i1 As Short = 0 To 9
            If Not Comun_Publico.Se_Sustituye_Tabla("CLI") Then Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CLI.LT" & i1 & "CLI'")
            If Not Comun_Publico.Se_Sustituye_Tabla("PRO") Then Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'PRO.LT" & i1 & "PRO'")
        Next
        ' The DIE status column gets DEF_A unless DIE is reported as replaced.
        If Not Comun_Publico.Se_Sustituye_Tabla("DIE") Then Datos.Sql("exec SP_BINDEFAULT DEF_A,'DIE.ESTDIE'")

        ' Format(i2, "00") pads the number to two digits, so the names run from 01 to 20. For
        ' example, i2 = 7 produces 'DDCTC.C07DDCTC' and 'ARACO.PP07ARACO'. Each pass binds sixteen
        ' columns, so the loop issues 320 binds, none of them gated by table replacement.
        For i2 As Short = 1 To 20
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DDCTC.C" & Format(i2, "00") & "DDCTC'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DDCTC.S" & Format(i2, "00") & "DDCTC'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DDCTC.A" & Format(i2, "00") & "DDCTC'")
            ' The SS prefix is a separate column family from the S prefix on the line above. For
            ' example, i2 = 3 gives both 'DDCTC.S03DDCTC' and 'DDCTC.SS03DDCTC'.
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DDCTC.SS" & Format(i2, "00") & "DDCTC'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DDPTC.C" & Format(i2, "00") & "DDPTC'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DDPTC.S" & Format(i2, "00") & "DDPTC'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARACO.E" & Format(i2, "00") & "ARACO'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARACO.S" & Format(i2, "00") & "ARACO'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARACO.F" & Format(i2, "00") & "ARACO'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARACO.O" & Format(i2, "00") & "ARACO'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARACO.M" & Format(i2, "00") & "ARACO'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARACO.PC" & Format(i2, "00") & "ARACO'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARACO.PP" & Format(i2, "00") & "ARACO'")

            ' The DORTC and DORTE columns use the same two-digit numbering as the blocks above,
            ' within the same twenty passes.
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DORTC.O" & Format(i2, "00") & "DORTC'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DORTC.F" & Format(i2, "00") & "DORTC'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DORTE.C" & Format(i2, "00") & "DORTE'")

        Next

        ' Written out one by one rather than looped. M01 receives DEF_CERO on twelve numbered
        ' columns in each of four prefixes: UV, IV, UC and IC.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV01M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV02M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV03M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV04M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV05M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV06M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV07M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV08M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV09M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV10M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV11M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UV12M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV01M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV02M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV03M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV04M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV05M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV06M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV07M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV08M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV09M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV10M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV11M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IV12M01'")


        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC01M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC02M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC03M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC04M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC05M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC06M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC07M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC08M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC09M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC10M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC11M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.UC12M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC01M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC02M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC03M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC04M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC05M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC06M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC07M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC08M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC09M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC10M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC11M01'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M01.IC12M01'")

        ' M04 and M05 each get the UV and IV families (01–12), but not the UC and IC families that
        ' M01 gets.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV01M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV02M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV03M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV04M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV05M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV06M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV07M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV08M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV09M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV10M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV11M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.UV12M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV01M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV02M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV03M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV04M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV05M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV06M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV07M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV08M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV09M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV10M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV11M04'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M04.IV12M04'")

        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV01M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV02M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV03M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV04M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV05M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV06M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV07M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV08M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV09M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV10M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV11M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.UV12M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV01M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV02M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV03M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV04M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV05M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV06M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV07M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV08M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV09M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV10M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV11M05'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M05.IV12M05'")

        ' M06 gets only the UC and IC families (01–12), the opposite split from M04 and M05.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC01M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC02M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC03M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC04M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC05M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC06M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC07M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC08M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC09M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC10M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC11M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.UC12M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC01M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC02M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC03M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC04M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC05M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC06M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC07M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC08M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC09M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC10M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC11M06'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'M06.IC12M06'")

        ' The IMSON flag column gets DEF_N only on CPC, CAC and CFC; CRC gets no such bind here.
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CPC.IMSONCPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CAC.IMSONCAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CFC.IMSONCFC'")

        ' The same status default DEF_P goes to all eight header tables, whose names end in C or
        ' P. CFP additionally gets DEF_N on SUSONCFP.
        Datos.Sql("exec SP_BINDEFAULT DEF_P,'CRC.ESTCRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_P,'CPC.ESTCPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_P,'CAC.ESTCAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_P,'CFC.ESTCFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_P,'CRP.ESTCRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_P,'CPP.ESTCPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_P,'CAP.ESTCAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_P,'CFP.ESTCFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CFP.SUSONCFP'")

        ' Every header table gets a zero default on its MON column.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRC.MONCRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPC.MONCPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAC.MONCAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFC.MONCFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRP.MONCRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPP.MONCPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAP.MONCAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFP.MONCFP'")

        ' Each header table has a pair of NRE and SRE columns, both defaulted to an empty string.
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CRC.NRECRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CRC.SRECRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CPC.NRECPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CPC.SRECPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CAC.NRECAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CAC.SRECAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CFC.NRECFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CFC.SRECFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CRP.NRECRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CRP.SRECRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CPP.NRECPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CPP.SRECPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CAP.NRECAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CAP.SRECAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CFP.NRECFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CFP.SRECFP'")


        ' Four numeric families (DES, DPP, DCO, BAI) get DEF_CERO across all eight header tables,
        ' giving thirty-two binds.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRC.DESCRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPC.DESCPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAC.DESCAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFC.DESCFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRP.DESCRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPP.DESCPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAP.DESCAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFP.DESCFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRC.DPPCRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPC.DPPCPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAC.DPPCAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFC.DPPCFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRP.DPPCRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPP.DPPCPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAP.DPPCAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFP.DPPCFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRC.DCOCRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPC.DCOCPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAC.DCOCAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFC.DCOCFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRP.DCOCRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPP.DCOCPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAP.DCOCAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFP.DCOCFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRC.BAICRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPC.BAICPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAC.BAICAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFC.BAICFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CRP.BAICRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPP.BAICPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAP.BAICAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFP.BAICFP'")

        ' EMSON gets DEF_N on six of the eight header tables (not CAP or CFP). CFC.RETEN2CFC,
        ' placed in this run of lines, gets DEF_CERO instead.
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CRC.EMSONCRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CPC.EMSONCPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CAC.EMSONCAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CFC.EMSONCFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CFC.RETEN2CFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CRP.EMSONCRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CPP.EMSONCPP'")
        ' The detail tables DRC through DFP mirror the eight header tables by name. From here on
        ' each column family is bound across all of them.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRC.PREDRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPC.PREDPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAC.PREDAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFC.PREDFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRP.PREDRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPP.PREDPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAP.PREDAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFP.PREDFP'")
        ' DDCTC and DDPTC also receive the blank VDL default, alongside the eight detail tables.
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DDCTC.VDLDDCTC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DDPTC.VDLDDPTC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DRC.VDLDRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DPC.VDLDPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DAC.VDLDAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DFC.VDLDFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DRP.VDLDRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DPP.VDLDPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DAP.VDLDAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DFP.VDLDFP'")
        ' The eight detail LOT columns are bound to DEF_BLANCO here and again further down.
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DRC.LOTDRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DPC.LOTDPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DAC.LOTDAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DFC.LOTDFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DRP.LOTDRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DPP.LOTDPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DAP.LOTDAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DFP.LOTDFP'")
        ' Unit columns default to one, while the quantity, total, weight and DT columns below
        ' default to zero.
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'DRC.UNIDRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'DPC.UNIDPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'DAC.UNIDAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'DFC.UNIDFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'DRP.UNIDRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'DPP.UNIDPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'DAP.UNIDAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'DFP.UNIDFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRC.CANDRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPC.CANDPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAC.CANDAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFC.CANDFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRP.CANDRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPP.CANDPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAP.CANDAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFP.CANDFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRC.TOTDRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPC.TOTDPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAC.TOTDAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFC.TOTDFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRP.TOTDRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPP.TOTDPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAP.TOTDAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFP.TOTDFP'")
        ' DMO, DF1 and DF2 get only their CAN columns (and DMO its PES column) from this group;
        ' they are not part of the eight-table pattern.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DMO.CANDMO'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DF1.CANDF1'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DF2.CANDF2'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DMO.PESDMO'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRC.CA1DRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPC.CA1DPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAC.CA1DAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFC.CA1DFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRP.CA1DRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPP.CA1DPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAP.CA1DAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFP.CA1DFP'")
        ' DT3, DT2 and DT1 are bound in descending order, each across all eight detail tables.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRC.DT3DRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPC.DT3DPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAC.DT3DAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFC.DT3DFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRP.DT3DRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPP.DT3DPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAP.DT3DAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFP.DT3DFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRC.DT2DRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPC.DT2DPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAC.DT2DAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFC.DT2DFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRP.DT2DRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPP.DT2DPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAP.DT2DAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFP.DT2DFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRC.DT1DRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPC.DT1DPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAC.DT1DAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFC.DT1DFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRP.DT1DRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPP.DT1DPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAP.DT1DAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFP.DT1DFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRC.PESDRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPC.PESDPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAC.PESDAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFC.PESDFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DRP.PESDRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DPP.PESDPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DAP.PESDAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'DFP.PESDFP'")

        ' DIE, AGE and FPA get DEF_UNO first on the four C-suffixed header tables, then the same
        ' three columns on the four P-suffixed ones.
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CRC.DIECRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CPC.DIECPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CAC.DIECAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CFC.DIECFC'")

        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CRC.AGECRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CPC.AGECPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CAC.AGECAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CFC.AGECFC'")


        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CRC.FPACRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CPC.FPACPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CAC.FPACAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CFC.FPACFC'")


        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CRP.DIECRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CPP.DIECPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CAP.DIECAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CFP.DIECFP'")

        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CRP.AGECRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CPP.AGECPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CAP.AGECAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CFP.AGECFP'")


        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CRP.FPACRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CPP.FPACPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CAP.FPACAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_UNO,'CFP.FPACFP'")

        ' Repeats the eight LOT binds from above and adds DF1 and DF2. A rebind replaces the
        ' existing binding, so each of those columns ends with DEF_BLANCO either way.
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DRC.LOTDRC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DPC.LOTDPC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DAC.LOTDAC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DFC.LOTDFC'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DRP.LOTDRP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DPP.LOTDPP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DAP.LOTDAP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DFP.LOTDFP'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DF1.LOTDF1'")
        Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'DF2.LOTDF2'")

        ' Same gate pattern as ART: i is reset to True first. ARA is skipped only when both
        ' Haz_Susti_Tablas is set and Se_Sustituye_Tabla reports ARA.
        i = True
        If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("ARA") Then i = False
        If i Then
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.ENTARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.SALARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.INIARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.MINARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.MAXARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.PESARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.PSCARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.PSPARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.FABARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.PEIARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.CA2ARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'ARA.UPCARA'")
            ' LOCARA is the only ARA column in this block that gets a blank default; the rest get
            ' zero.
            Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'ARA.LOCARA'")
        End If
        ' This branch runs only when Empresa returns True for the literal passed. DEF_MENOS18 is
        ' created on that path alone, after an existence check that uses TYPE rather than XTYPE.
        If Empresa("MORA") Then
            If Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_MENOS18' AND TYPE = 'D'").Tables(0).Rows.Count = 0 Then
                Datos.Sql("CREATE DEFAULT DEF_MENOS18 AS '-18'")
            End If
            ' These three ARA binds sit outside the ARA replacement gate above, so they run in
            ' this branch even when the ARA block was skipped.
            Datos.Sql("exec SP_BINDEFAULT DEF_S,'ARA.HIESUFARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_S,'ARA.ORGLEPARA'")
            Datos.Sql("exec SP_BINDEFAULT DEF_S,'ARA.CONPARARA'")
        End If

        Datos.Sql("exec SP_BINDEFAULT DEF_S,'DCO.PARDCO'")
        Datos.Sql("exec SP_BINDEFAULT DEF_S,'DCO.ESTDCO'")
        ' The CLN check calls Se_Sustituye_Tabla alone, without Haz_Susti_Tablas, unlike the PRM
        ' gate that follows.
        If Not Comun_Publico.Se_Sustituye_Tabla("CLN") Then Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CLN.PSCCLN'")
        ' Reset before the PRM gate, because the ARA gate may have left i False.
        i = True
        If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("PRM") Then i = False
        If i Then Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'PRM.PSPPRM'")

        ' Column names put an underscore before the two-digit number. For example, i1 = 9 gives
        ' 'PRE.DEOPRE_09'. Five families over fourteen passes make seventy binds.
        For i1 As Short = 1 To 14
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'PRE.PROPRE_" & Format(i1, "00") & "'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'PRE.DEOPRE_" & Format(i1, "00") & "'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'PRE.HEOPRE_" & Format(i1, "00") & "'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'PRE.DEPPRE_" & Format(i1, "00") & "'")
            Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'PRE.HEPPRE_" & Format(i1, "00") & "'")
        Next

        ' COB and PAG each get DEF_X on a status column whose name carries an extra C before the
        ' table suffix.
        Datos.Sql("exec SP_BINDEFAULT DEF_X,'COB.ESTCCOB'")
        Datos.Sql("exec SP_BINDEFAULT DEF_X,'PAG.ESTCPAG'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'DAS.PUNDAS'")

        Datos.Sql("exec SP_BINDEFAULT DEF_N,'INM.BLQINM'")

        ' The unqualified Se_Sustituye_Tabla is used here with no Haz_Susti_Tablas check, so MAE
        ' is skipped whenever that call reports it.
        If Not Se_Sustituye_Tabla("MAE") Then Datos.Sql("exec SP_BINDEFAULT DEF_N,'MAE.BLQEMAE'")

        ' The ENT column gets the four-character string '0000', while the amount-style columns
        ' after it get a single '0'.
        Datos.Sql("exec SP_BINDEFAULT DEF_4CEROS,'CAR.ENTCAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAR.IMPCAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAR.PAGCAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAR.CONCAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAR.GASCAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAR.NRECAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAR.COMCAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAR.MONCAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CAR.CL1CAR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CAR.SGACAR'")

        ' CPR follows the CAR layout but has no CL1 or SGA column bound.
        Datos.Sql("exec SP_BINDEFAULT DEF_4CEROS,'CPR.ENTCPR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPR.IMPCPR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPR.PAGCPR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPR.CONCPR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPR.GASCPR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPR.NRECPR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPR.COMCPR'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'CPR.MONCPR'")

        ' All four CLI binds depend on the single Se_Sustituye_Tabla check. ENTCLI gets the same
        ' '0000' string default as the ENT columns of CAR and CPR.
        If Not Se_Sustituye_Tabla("CLI") Then
            Datos.Sql("exec SP_BINDEFAULT DEF_N,'CLI.BLQCLI'")
            Datos.Sql("exec SP_BINDEFAULT DEF_BLANCO,'CLI.BCECLI'")
            Datos.Sql("exec SP_BINDEFAULT DEF_4CEROS,'CLI.ENTCLI'")
            '01 -NO admite PAgares '
            '02 -No admite Rec±bos'
            Datos.Sql("exec SP_BINDEFAULT DEF_N,'CLI.ADECLI'")
        End If

        ' These three ART flags are gated by Se_Sustituye_Tabla alone. When Haz_Susti_Tablas is
        ' False they can be skipped even though the earlier ART block ran, and the reverse also
        ' holds.
        If Not Se_Sustituye_Tabla("ART") Then
            Datos.Sql("exec SP_BINDEFAULT DEF_N,'ART.BLQART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_N,'ART.BLQCLIART'")
            Datos.Sql("exec SP_BINDEFAULT DEF_N,'ART.BLQPROART'")
        End If

        ' Only the PRO flag column is gated here; the PRO LT columns were handled in the loop near
        ' the top.
        If Not Se_Sustituye_Tabla("PRO") Then
            Datos.Sql("exec SP_BINDEFAULT DEF_N,'PRO.BLQPRO'")
        End If


        ' Both DHO columns get the five-character string '00000'.
        Datos.Sql("exec SP_BINDEFAULT DEF_5CEROS,'DHO.CCODHO'")
        Datos.Sql("exec SP_BINDEFAULT DEF_5CEROS,'DHO.FASDHO'")

        ' The last binds: the three WDPE DT columns get zero with no gate.
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'WDPE.DT1WDPE'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'WDPE.DT2WDPE'")
        Datos.Sql("exec SP_BINDEFAULT DEF_CERO,'WDPE.DT3WDPE'")


    End Sub

End Module
