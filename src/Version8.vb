' Brings a SQL Server company database to the column types, nullability and index set that the
' program's SQL relies on, using one private routine made of catalog-guarded statements. It opens
' with four Datos.Sel probes of SYSCOLUMNS. When a probe finds a nullable column, its block fills
' NULL amounts through Gran_Sql between two Deshabilita_Tri_Res calls, sets Hay_Alter and shows
' the warning box at most once. Next comes a long, ordered run of Sql calls that create or drop
' indexes, widen key columns, turn float columns into DECIMAL(19,6) and make nullable columns NOT
' NULL once their NULLs are filled. Values from Par, Empresa, Glo_FrutasVerduras, SqlServer,
' Haz_Susti_Tablas and Se_Sustituye_Tabla switch optional parts on or off, and Reduce_Log_Mdf runs
' last only when Hay_Alter was set. Most statements test the catalog first, so a second run finds
' each change in place and skips it.
Partial Module Version8

    ''' <summary>
    ''' Runs from top to bottom with no early exit, and the order of its statements matters. NULL
    ''' fills come before the NOT NULL conversions of the same columns. For the date, CUEDAS and
    ''' CODDPC/CODDPP columns, the index on the column is dropped before the ALTER and created again
    ''' after it. A new conversion added here has to respect the same ordering.
    ''' </summary>
    Private Sub Tipos_Datos_Indices()

        ' Hay_Alter becomes True when any of the four NULL-fill blocks runs, and it later decides
        ' whether Reduce_Log_Mdf is called. Un_Aviso keeps the critical warning to one box per
        ' call, because each block shows the box only while Un_Aviso is still False. Haz_Index is
        ' set back to True before each optional index and cleared only when Haz_Susti_Tablas is on
        ' and Se_Sustituye_Tabla reports the table.
        Dim Hay_Alter As Boolean = False, Un_Aviso As Boolean = False, Haz_Index As Boolean

        ' Prefix shared by the many NOT NULL conversions below. It ends in "AND " and leaves its
        ' parenthesis open, so each caller must append a NAME test and the closing parenthesis.
        ' For example, appending " NAME = 'NRECRC') ALTER TABLE CRC ..." gives IF EXISTS (SELECT
        ' NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND
        ' NAME = 'NRECRC') ALTER TABLE CRC ..., which runs the ALTER only while that column still
        ' accepts NULL.
        Dim Quita_Un_Flag As String = "IF EXISTS (SELECT NAME FROM SYSCOLUMNS " &
                                      "WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND "

        ' The probe matches a column only inside its own table. SUBSTRING(NAME,4,3) takes
        ' characters four to six of the column name: for TOTDRC that is DRC, so the row counts
        ' only when OBJECT_NAME(ID) is also DRC. ISNULLABLE = 1 keeps only columns that still
        ' accept NULL. A non-zero row count means at least one listed column is nullable, and then
        ' the whole block runs, including updates of columns that are not in the list.
        If Datos.Sel("SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME IN('TOTDRC','TOTDPP','TOTDAC','TOTDFC')", "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then

            ' Setting Hay_Alter here makes Reduce_Log_Mdf run at the end. In a single-line If,
            ' every colon-separated statement after Then is conditional, so Un_Aviso becomes True
            ' only together with the MsgBox, and the box appears once even when several blocks
            ' run. MsgBox is modal, so nothing below starts until the user closes it.
            Hay_Alter = True : If Un_Aviso = False Then MsgBox("AVISO: Se va a verificar los tipos de datos de la base de datos " & Glo_EmpDir & "." & vbCrLf & vbCrLf & "*** NO INTERRUMPA EL PROCESO. PUEDE TARDAR VARIOS MINUTOS ***", MsgBoxStyle.Critical) : Un_Aviso = True

            ' Deshabilita_Tri_Res is called with True before the updates and with False after
            ' them, both times with the same "#001#" argument. Any update added to this block
            ' belongs between the two calls so that the pair stays balanced.
            Deshabilita_Tri_Res("#001#", True)

            ' Puts 0 into NULL totals so that the later TOT conversions to NOT NULL can succeed,
            ' because SQL Server refuses to make a column NOT NULL while any row still holds NULL.
            ' Each WHERE clause limits the update to NULL rows, so rows that already have a value
            ' are untouched and a rerun changes nothing.
            Gran_Sql("UPDATE DRC SET TOTDRC = 0 WHERE (TOTDRC IS NULL) ")
            Gran_Sql("UPDATE DPC SET TOTDPC = 0 WHERE (TOTDPC IS NULL) ")
            Gran_Sql("UPDATE DAC SET TOTDAC = 0 WHERE (TOTDAC IS NULL) ")
            Gran_Sql("UPDATE DFC SET TOTDFC = 0 WHERE (TOTDFC IS NULL) ")

            ' The same fill for DRP, DPP, DAP and DFP, which matches the TOT conversions that run
            ' much later for those four tables.
            Gran_Sql("UPDATE DRP SET TOTDRP = 0 WHERE (TOTDRP IS NULL) ")
            Gran_Sql("UPDATE DPP SET TOTDPP = 0 WHERE (TOTDPP IS NULL) ")
            Gran_Sql("UPDATE DAP SET TOTDAP = 0 WHERE (TOTDAP IS NULL) ")
            Gran_Sql("UPDATE DFP SET TOTDFP = 0 WHERE (TOTDFP IS NULL) ")

            ' Closes the bracket opened above. There is no Try/Finally in this method, so this
            ' call is reached only when every update above returns normally.
            Deshabilita_Tri_Res("#001#", False)

        End If

        ' Same probe shape as the TOT block, listing the DT1 columns of DRC, DPC, DRP and DPP.
        ' When any of them is nullable, the block fills NULLs in the DT1, DT2 and DT3 columns of
        ' those four tables, not only in the probed column.
        If Datos.Sel("SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME IN ('DT1DRC','DT1DPC','DT1DRP','DT1DPP')", "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then

            Hay_Alter = True : If Un_Aviso = False Then MsgBox("AVISO: Se va a verificar los tipos de datos de la base de datos " & Glo_EmpDir & "." & vbCrLf & vbCrLf & "*** NO INTERRUMPA EL PROCESO. PUEDE TARDAR VARIOS MINUTOS ***", MsgBoxStyle.Critical) : Un_Aviso = True

            Deshabilita_Tri_Res("#001#", True)

            ' These fills prepare the DT3, DT2 and DT1 NOT NULL conversions that run later for
            ' these four tables. The DAC, DFC, DAP and DFP versions of the same columns get no
            ' fill from this block.
            Gran_Sql("UPDATE DRC SET DT1DRC = 0 WHERE (DT1DRC IS NULL) ")
            Gran_Sql("UPDATE DPC SET DT1DPC = 0 WHERE (DT1DPC IS NULL) ")
            Gran_Sql("UPDATE DRP SET DT1DRP = 0 WHERE (DT1DRP IS NULL) ")
            Gran_Sql("UPDATE DPP SET DT1DPP = 0 WHERE (DT1DPP IS NULL) ")

            Gran_Sql("UPDATE DRC SET DT2DRC = 0 WHERE (DT2DRC IS NULL) ")
            Gran_Sql("UPDATE DPC SET DT2DPC = 0 WHERE (DT2DPC IS NULL) ")
            Gran_Sql("UPDATE DRP SET DT2DRP = 0 WHERE (DT2DRP IS NULL) ")
            Gran_Sql("UPDATE DPP SET DT2DPP = 0 WHERE (DT2DPP IS NULL) ")

            Gran_Sql("UPDATE DRC SET DT3DRC = 0 WHERE (DT3DRC IS NULL) ")
            Gran_Sql("UPDATE DPC SET DT3DPC = 0 WHERE (DT3DPC IS NULL) ")
            Gran_Sql("UPDATE DRP SET DT3DRP = 0 WHERE (DT3DRP IS NULL) ")
            Gran_Sql("UPDATE DPP SET DT3DPP = 0 WHERE (DT3DPP IS NULL) ")

            ' Same closing call as in the TOT block, reached only after all twelve DT updates have
            ' returned.
            Deshabilita_Tri_Res("#001#", False)

        End If

        ' Probe on the DPP columns of CRC, CPC, CRP and CPP. A hit also triggers the fills of the
        ' DCO and DES columns of those tables, which have no probe of their own, so a nullable DES
        ' column is filled only when a DPP column is nullable too.
        If Datos.Sel("SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME IN ('DPPCRC','DPPCPC','DPPCRP','DPPCPP')", "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then

            Hay_Alter = True : If Un_Aviso = False Then MsgBox("AVISO: Se va a verificar los tipos de datos de la base de datos " & Glo_EmpDir & "." & vbCrLf & vbCrLf & "*** NO INTERRUMPA EL PROCESO. PUEDE TARDAR VARIOS MINUTOS ***", MsgBoxStyle.Critical) : Un_Aviso = True

            Deshabilita_Tri_Res("#001#", True)

            ' These twelve fills prepare the DECIMAL(19,6) NOT NULL conversions of the DPP, DCO
            ' and DES columns further down. The CAC, CFC, CAP and CFP versions of those columns
            ' are converted there without a fill from this block.
            Gran_Sql("UPDATE CRC SET DPPCRC = 0 WHERE (DPPCRC IS NULL) ")
            Gran_Sql("UPDATE CPC SET DPPCPC = 0 WHERE (DPPCPC IS NULL) ")
            Gran_Sql("UPDATE CRP SET DPPCRP = 0 WHERE (DPPCRP IS NULL) ")
            Gran_Sql("UPDATE CPP SET DPPCPP = 0 WHERE (DPPCPP IS NULL) ")

            Gran_Sql("UPDATE CRC SET DCOCRC = 0 WHERE (DCOCRC IS NULL) ")
            Gran_Sql("UPDATE CPC SET DCOCPC = 0 WHERE (DCOCPC IS NULL) ")
            Gran_Sql("UPDATE CRP SET DCOCRP = 0 WHERE (DCOCRP IS NULL) ")
            Gran_Sql("UPDATE CPP SET DCOCPP = 0 WHERE (DCOCPP IS NULL) ")

            Gran_Sql("UPDATE CRC SET DESCRC = 0 WHERE (DESCRC IS NULL) ")
            Gran_Sql("UPDATE CPC SET DESCPC = 0 WHERE (DESCPC IS NULL) ")
            Gran_Sql("UPDATE CRP SET DESCRP = 0 WHERE (DESCRP IS NULL) ")
            Gran_Sql("UPDATE CPP SET DESCPP = 0 WHERE (DESCPP IS NULL) ")

            Deshabilita_Tri_Res("#001#", False)

        End If

        ' Last probe-and-fill pair, covering the BAI columns of CRC, CPC, CRP and CPP, ahead of
        ' the BAI NOT NULL conversions.
        If Datos.Sel("SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME IN ('BAICRC','BAICPC','BAICRP','BAICPP')", "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then

            Hay_Alter = True : If Un_Aviso = False Then MsgBox("AVISO: Se va a verificar los tipos de datos de la base de datos " & Glo_EmpDir & "." & vbCrLf & vbCrLf & "*** NO INTERRUMPA EL PROCESO. PUEDE TARDAR VARIOS MINUTOS ***", MsgBoxStyle.Critical) : Un_Aviso = True

            Deshabilita_Tri_Res("#001#", True)

            Gran_Sql("UPDATE CRC SET BAICRC = 0 WHERE (BAICRC IS NULL) ")
            Gran_Sql("UPDATE CPC SET BAICPC = 0 WHERE (BAICPC IS NULL) ")
            Gran_Sql("UPDATE CRP SET BAICRP = 0 WHERE (BAICRP IS NULL) ")
            Gran_Sql("UPDATE CPP SET BAICPP = 0 WHERE (BAICPP IS NULL) ")

            Deshabilita_Tri_Res("#001#", False)

        End If

        ' Applies the warning rule once more at the end of the fill phase: the box is shown only
        ' when some block set Hay_Alter and Un_Aviso is still False, so the user never sees it
        ' twice in one call.
        If Hay_Alter = True And Un_Aviso = False Then MsgBox("AVISO: Se va a verificar los tipos de datos de la base de datos " & Glo_EmpDir & "." & vbCrLf & vbCrLf & "*** NO INTERRUMPA EL PROCESO. PUEDE TARDAR VARIOS MINUTOS ***", MsgBoxStyle.Critical) : Un_Aviso = True

        ' Index guards look up SYSINDEXES by index name alone, not by table, so each index name
        ' used in this method must be unique in the database for IF NOT EXISTS to test the
        ' intended index. This index is built only when Glo_FrutasVerduras is True. Its INCLUDE
        ' list lets queries that filter on FECDPCPREP and OBSDPCPREP read the four included
        ' columns from the index alone.
        If Glo_FrutasVerduras = True Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPCPREP_LLL') CREATE NONCLUSTERED INDEX [I_DPCPREP_LLL] ON [dbo].[DPCPREP] ([FECDPCPREP],[OBSDPCPREP]) INCLUDE ([DOCDPCPREP],[TIPDPCPREP],[NUMDPCPREP],[LLLDPCPREP])", "", False, True)

        ' Se_Sustituye_Tabla is asked directly here, without the Haz_Susti_Tablas test used for
        ' CAJ, CLI and the later tables, so a True answer skips the CLA index whatever
        ' Haz_Susti_Tablas holds.
        If Se_Sustituye_Tabla("CLA") = False Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CLA_AUX') CREATE NONCLUSTERED INDEX [I_CLA_AUX] ON [dbo].[CLA] ([PRICLA],[PRFCLA],[ARICLA],[ARFCLA],[FAICLA],[FAFCLA],[CLICLA],[CLFCLA],[CAICLA],[CAFCLA],[SUICLA],[SUFCLA],[FEICLA],[FEFCLA])", "", False, True)
        ' And does not short-circuit, so Se_Sustituye_Tabla("ARA") is called even when the LOT
        ' parameter is not "S". The index is created only when the parameter is "S" and ARA is not
        ' reported.
        If Par("LOT") = "S" And Se_Sustituye_Tabla("ARA") = False Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_ARA_LOT') CREATE NONCLUSTERED INDEX [I_ARA_LOT] ON [dbo].[ARA] ([LOTARA])", "", False, True)

        ' These four LOT indexes are dropped on every run if they exist, and no later statement in
        ' this method creates them again, so they are absent when it returns.
        Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DAC_LOT') DROP INDEX [DAC].[I_DAC_LOT]", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DFC_LOT') DROP INDEX [DFC].[I_DFC_LOT]", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DAP_LOT') DROP INDEX [DAP].[I_DAP_LOT]", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DFP_LOT') DROP INDEX [DFP].[I_DFP_LOT]", "", False, True)

        ' Index creations that run once: on later calls, IF NOT EXISTS finds the name and the
        ' statement does nothing, even if the existing index has different columns.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DF1_LOT') CREATE INDEX [I_DF1_LOT] ON [DF1]([LOTDF1])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_PAR_USU') CREATE INDEX [I_PAR_USU] ON [PAR]([USUPAR])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_USU_GRU') CREATE INDEX [I_USU_GRU] ON [USU]([GRUUSU])", "", False, True)
        ' NONCLUSTERED is the default for CREATE INDEX in SQL Server, so statements with and
        ' without the keyword produce the same kind of index.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPCPREP_ART') CREATE NONCLUSTERED INDEX [I_DPCPREP_ART] ON [DPCPREP]([ARTDPCPREP],[ALMDPCPREP],[LOTDPCPREP],[CA1DPCPREP],[PE1DPCPREP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DORTC_MODCOL') CREATE INDEX [I_DORTC_MODCOL] ON [DORTC]([MODDORTC],[COLDORTC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DORTE_MODCOL') CREATE INDEX [I_DORTE_MODCOL] ON [DORTE]([MODDORTE],[COLDORTE])", "", False, True)
        ' Removes the single-column I_DDCTC_MOD if present before the composite index on MODDDCTC
        ' and COLDDCTC is added.
        Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DDCTC_MOD') DROP INDEX [DDCTC].[I_DDCTC_MOD]", "", False, True)
        ' Composite index that leads on MODDDCTC, so queries filtering on MODDDCTC alone can also
        ' seek on it.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DDCTC_MODCOL') CREATE INDEX [I_DDCTC_MODCOL] ON [DDCTC]([MODDDCTC],[COLDDCTC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DDPTC_MODCOL') CREATE INDEX [I_DDPTC_MODCOL] ON [DDPTC]([MODDDPTC],[COLDDPTC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DDCTC_VDLDDCTC') CREATE INDEX [I_DDCTC_VDLDDCTC] ON [DDCTC]([VDLDDCTC])", "", False, True)

        ' In a single-line If, all three colon-separated HCLI statements belong to the Then part,
        ' so all of them are skipped when Se_Sustituye_Tabla("HCLI") is True. The old index on
        ' DOC, TIP and NUM is dropped, and a new one is built on the same three columns in the
        ' order NUM, TIP, DOC, plus an index on FECHCLI.
        If Se_Sustituye_Tabla("HCLI") = False Then Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_HCLI_DOCTIPNUM') DROP INDEX [HCLI].[I_HCLI_DOCTIPNUM]", "", False, True) : Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_HCLI_NUMTIPDOC') CREATE INDEX [I_HCLI_NUMTIPDOC] ON [HCLI]([NUMHCLI],[TIPHCLI],[DOCHCLI])", "", False, True) : Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_HCLI_FEC') CREATE INDEX [I_HCLI_FEC] ON [HCLI]([FECHCLI])", "", False, True)
        ' There is no If here, so the HPRO drop and both creations run on every call; the colons
        ' only put three statements on one line.
        Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_HPRO_DOCTIPNUM') DROP INDEX [HPRO].[I_HPRO_DOCTIPNUM]", "", False, True) : Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_HPRO_NUMTIPDOC') CREATE INDEX [I_HPRO_NUMTIPDOC] ON [HPRO]([NUMHPRO],[TIPHPRO],[DOCHPRO])", "", False, True) : Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_HPRO_FEC') CREATE INDEX [I_HPRO_FEC] ON [HPRO]([FECHPRO])", "", False, True)

        ' A UNIQUE index: creating it fails if DCO already holds two rows with the same CCODCO and
        ' FASDCO pair, and once it exists it rejects any insert or update that would produce such
        ' a pair.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DCO_CCOFAS') CREATE UNIQUE INDEX [I_DCO_CCOFAS] ON [DCO]([CCODCO],[FASDCO])", "", False, True)

        ' The INCLUDE columns are stored in the index leaf level, so queries on VA0CAR, VA1CAR and
        ' VA2CAR can return FecCar and PagCar without reading the table rows.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAR_VA0') CREATE NONCLUSTERED INDEX [I_CAR_VA0] ON [dbo].[CAR] ([VA0CAR],[VA1CAR],[VA2CAR]) INCLUDE ([FecCar],[PagCar])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CTR_COD') CREATE INDEX [I_CTR_COD] ON [CTR]([CODCTR])", "", False, True)

        ' This three-statement pattern recurs for CAJ, CLI, PRO, PAL, PPL, PRM and ART. Haz_Index
        ' must be reset to True each time because the flag is shared. AndAlso means
        ' Se_Sustituye_Tabla is called only when Haz_Susti_Tablas is True, and with
        ' Haz_Susti_Tablas False the index statement is always issued.
        Haz_Index = True : If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("CAJ") Then Haz_Index = False
        ' Composite index on CAJCAJ then FECCAJ. It is created before the CAJCAJ TINYINT
        ' conversion further down.
        If Haz_Index Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAJ_CAJ') CREATE INDEX [I_CAJ_CAJ] ON [CAJ]([CAJCAJ],[FECCAJ])", "", False, True)

        Haz_Index = True : If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("CLI") Then Haz_Index = False
        If Haz_Index Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CLI_CIF') CREATE INDEX [I_CLI_CIF] ON [CLI]([CIFCLI])", "", False, True)

        Haz_Index = True : If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("PRO") Then Haz_Index = False
        If Haz_Index Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_PRO_CIF') CREATE INDEX [I_PRO_CIF] ON [PRO]([CIFPRO])", "", False, True)


        ' One-way replacement: only when the older I_CAR_CLI exists is it dropped and replaced by
        ' I_CAR_CLI_EST on CLICAR and ESTCAR with four included amounts. A database that has
        ' neither index gets no I_CAR_CLI_EST from this statement.
        Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAR_CLI') BEGIN DROP INDEX [CAR].[I_CAR_CLI] CREATE INDEX [I_CAR_CLI_EST] ON [CAR]([CLICAR],[ESTCAR]) INCLUDE ([ImpCar],[PagCar],[GasCar],[SgaCar]) END", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAR_BDE') CREATE INDEX [I_CAR_BDE] ON [CAR]([BDECAR])", "", False, True)

        ' The check below reads sys.indexes, sys.index_columns, sys.columns and sys.tables, which
        ' are SQL Server catalog views, so it runs only when SqlServer is True.
        If SqlServer = True Then
            ' Returns a row only when I_CAR_CLI_EST carries IMPCAR as an included column
            ' (is_included_column = 1). Zero rows means the index is either absent or was built
            ' without that INCLUDE list; in both cases the statement below is sent.
            If Datos.Sel("SELECT DISTINCT T.Name 'Table Name', I.Name 'Index Name', I.type_desc 'Index Type', C.Name 'Included Column Name' FROM sys.indexes I INNER JOIN sys.index_columns IC ON  I.object_id = IC.object_id AND I.index_id = IC.index_id  INNER JOIN sys.columns C ON IC.object_id = C.object_id and IC.column_id = C.column_id INNER JOIN sys.tables T ON I.object_id = T.object_id WHERE is_included_column = 1 AND I.Name = 'I_CAR_CLI_EST' AND C.Name = 'IMPCAR'", "", "", False, False, "", "", False).Tables(0).Rows.Count = 0 Then
                ' Rebuilds the index with the full INCLUDE list, but only if it exists. When it is
                ' absent, IF EXISTS fails and nothing is created, so an index without included
                ' columns is upgraded while a database without the index stays as it is.
                Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAR_CLI_EST') BEGIN DROP INDEX [CAR].[I_CAR_CLI_EST] CREATE INDEX [I_CAR_CLI_EST] ON [CAR]([CLICAR],[ESTCAR]) INCLUDE ([ImpCar],[PagCar],[GasCar],[SgaCar]) END", "", False, True)
            End If
        End If


        ' Created on every database, with no option check.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_COB_CLI') CREATE INDEX [I_COB_CLI] ON [COB]([CLICOB])", "", False, True)

        ' The PCL index depends on the replacement check for CLI rather than PCL, and the CLN
        ' index depends on Se_Sustituye_Tabla("CLN") alone. Neither line looks at
        ' Haz_Susti_Tablas.
        If Se_Sustituye_Tabla("CLI") = False Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_PCL_CLI') CREATE INDEX [I_PCL_CLI] ON [PCL]([CLIPCL])", "", False, True)
        If Se_Sustituye_Tabla("CLN") = False Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_ART_CLN') CREATE INDEX [I_ART_CLN] ON [CLN]([ARTCLN])", "", False, True)

        ' Same reset-then-test pattern as for CAJ, now for PAL, then PPL, PRM and ART.
        Haz_Index = True : If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("PAL") Then Haz_Index = False
        If Haz_Index Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_PAL_ART') CREATE INDEX [I_PAL_ART] ON [PAL]([ARTPAL])", "", False, True)

        Haz_Index = True : If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("PPL") Then Haz_Index = False
        If Haz_Index Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_PPL_PRO') CREATE INDEX [I_PPL_PRO] ON [PPL]([PROPPL])", "", False, True)

        Haz_Index = True : If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("PRM") Then Haz_Index = False
        If Haz_Index Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_ART_PRM') CREATE INDEX [I_ART_PRM] ON [PRM]([ARTPRM])", "", False, True)

        Haz_Index = True : If Haz_Susti_Tablas AndAlso Se_Sustituye_Tabla("ART") Then Haz_Index = False
        If Haz_Index Then Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_ART_PRO') CREATE INDEX [I_ART_PRO] ON [ART]([PROART])", "", False, True)

        ' Index on PROCFA with five included columns, so lookups by PROCFA can return document
        ' type, number, state and NreCfa from the index alone.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CFA_PRO') CREATE INDEX [I_CFA_PRO] ON [CFA]([PROCFA]) INCLUDE ([DocCfa],[TipCfa],[NumCfa],[EstCfa],[NreCfa])", "", False, True)

        ' One index per table on the CLI column of CRC, CPC, CAC and CFC, followed by one on each
        ' table's FEC column. The FEC indexes must exist before the date conversions further down,
        ' which drop them by name before they alter the column.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CRC_CLI') CREATE INDEX [I_CRC_CLI] ON [CRC]([CLICRC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CPC_CLI') CREATE INDEX [I_CPC_CLI] ON [CPC]([CLICPC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAC_CLI') CREATE INDEX [I_CAC_CLI] ON [CAC]([CLICAC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CFC_CLI') CREATE INDEX [I_CFC_CLI] ON [CFC]([CLICFC])", "", False, True)

        ' A DROP INDEX on a missing index raises an error, so these creations must stay ahead of
        ' the FEC conversions that drop and rebuild them.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CRC_FEC') CREATE INDEX [I_CRC_FEC] ON [CRC]([FECCRC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CPC_FEC') CREATE INDEX [I_CPC_FEC] ON [CPC]([FECCPC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAC_FEC') CREATE INDEX [I_CAC_FEC] ON [CAC]([FECCAC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CFC_FEC') CREATE INDEX [I_CFC_FEC] ON [CFC]([FECCFC])", "", False, True)

        ' Same one-way replacement as for CAR: I_CPR_PRO gives way to I_CPR_PRO_EST on PROCPR and
        ' ESTCPR only when the old index is found.
        Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CPR_PRO') BEGIN DROP INDEX [CPR].[I_CPR_PRO] CREATE INDEX [I_CPR_PRO_EST] ON [CPR]([PROCPR],[ESTCPR]) END", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CPR_BDE') CREATE INDEX [I_CPR_BDE] ON [CPR]([BDECPR])", "", False, True)

        ' One index per table on the PRO column of PAG, CRP, CPP, CAP and CFP.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_PAG_PRO') CREATE INDEX [I_PAG_PRO] ON [PAG]([PROPAG])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CRP_PRO') CREATE INDEX [I_CRP_PRO] ON [CRP]([PROCRP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CPP_PRO') CREATE INDEX [I_CPP_PRO] ON [CPP]([PROCPP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAP_PRO') CREATE INDEX [I_CAP_PRO] ON [CAP]([PROCAP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CFP_PRO') CREATE INDEX [I_CFP_PRO] ON [CFP]([PROCFP])", "", False, True)

        ' FEC indexes for CRP, CPP, CAP and CFP, needed by the matching date conversions below for
        ' the same drop-then-rebuild reason.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CRP_FEC') CREATE INDEX [I_CRP_FEC] ON [CRP]([FECCRP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CPP_FEC') CREATE INDEX [I_CPP_FEC] ON [CPP]([FECCPP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAP_FEC') CREATE INDEX [I_CAP_FEC] ON [CAP]([FECCAP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CFP_FEC') CREATE INDEX [I_CFP_FEC] ON [CFP]([FECCFP])", "", False, True)

        ' Index on SRECAP that includes the document key and date, so searches by SRECAP can
        ' return them without a table read.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAP_SRE') CREATE NONCLUSTERED INDEX [I_CAP_SRE] ON [CAP]([SRECAP]) INCLUDE ([DocCap],[TipCap],[NumCap],[FecCap])", "", False, True)

        ' LENGTH in SYSCOLUMNS is the storage size in bytes, so a count of exactly 1 means the
        ' only CODFA1 column is still two bytes long. The batch drops the I_FA1 primary key first,
        ' because a primary key column cannot be altered. It then widens CODFA1 to VARCHAR(10) NOT
        ' NULL and NOMFA1 to VARCHAR(50) and adds the clustered key again. After one run the
        ' length is 10, the count is 0 and the batch is skipped.
        Sql("IF (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'CODFA1' AND LENGTH = 2) = 1 BEGIN ALTER TABLE FA1 DROP CONSTRAINT I_FA1 ALTER TABLE FA1 ALTER COLUMN CODFA1 VARCHAR(10) NOT NULL ALTER TABLE FA1 ALTER COLUMN NOMFA1 VARCHAR(50) ALTER TABLE [FA1] WITH NOCHECK ADD CONSTRAINT [I_FA1] PRIMARY KEY CLUSTERED ([CODFA1]) ON [PRIMARY]END ", "", False, True)
        ' The same conversion for FA2 to FA6, each tested on its own, so a database where only
        ' some of the six tables have the short key converts just those.
        Sql("IF (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'CODFA2' AND LENGTH = 2) = 1 BEGIN ALTER TABLE FA2 DROP CONSTRAINT I_FA2 ALTER TABLE FA2 ALTER COLUMN CODFA2 VARCHAR(10) NOT NULL ALTER TABLE FA2 ALTER COLUMN NOMFA2 VARCHAR(50) ALTER TABLE [FA2] WITH NOCHECK ADD CONSTRAINT [I_FA2] PRIMARY KEY CLUSTERED ([CODFA2]) ON [PRIMARY]END ", "", False, True)
        Sql("IF (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'CODFA3' AND LENGTH = 2) = 1 BEGIN ALTER TABLE FA3 DROP CONSTRAINT I_FA3 ALTER TABLE FA3 ALTER COLUMN CODFA3 VARCHAR(10) NOT NULL ALTER TABLE FA3 ALTER COLUMN NOMFA3 VARCHAR(50) ALTER TABLE [FA3] WITH NOCHECK ADD CONSTRAINT [I_FA3] PRIMARY KEY CLUSTERED ([CODFA3]) ON [PRIMARY]END ", "", False, True)
        Sql("IF (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'CODFA4' AND LENGTH = 2) = 1 BEGIN ALTER TABLE FA4 DROP CONSTRAINT I_FA4 ALTER TABLE FA4 ALTER COLUMN CODFA4 VARCHAR(10) NOT NULL ALTER TABLE FA4 ALTER COLUMN NOMFA4 VARCHAR(50) ALTER TABLE [FA4] WITH NOCHECK ADD CONSTRAINT [I_FA4] PRIMARY KEY CLUSTERED ([CODFA4]) ON [PRIMARY]END ", "", False, True)
        Sql("IF (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'CODFA5' AND LENGTH = 2) = 1 BEGIN ALTER TABLE FA5 DROP CONSTRAINT I_FA5 ALTER TABLE FA5 ALTER COLUMN CODFA5 VARCHAR(10) NOT NULL ALTER TABLE FA5 ALTER COLUMN NOMFA5 VARCHAR(50) ALTER TABLE [FA5] WITH NOCHECK ADD CONSTRAINT [I_FA5] PRIMARY KEY CLUSTERED ([CODFA5]) ON [PRIMARY]END ", "", False, True)
        Sql("IF (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'CODFA6' AND LENGTH = 2) = 1 BEGIN ALTER TABLE FA6 DROP CONSTRAINT I_FA6 ALTER TABLE FA6 ALTER COLUMN CODFA6 VARCHAR(10) NOT NULL ALTER TABLE FA6 ALTER COLUMN NOMFA6 VARCHAR(50) ALTER TABLE [FA6] WITH NOCHECK ADD CONSTRAINT [I_FA6] PRIMARY KEY CLUSTERED ([CODFA6]) ON [PRIMARY]END ", "", False, True)

        ' TYPE_NAME(XTYPE) gives the column's type name, and any of these CAJ columns that is not
        ' yet TINYINT is converted. The probe has no table filter, so it matches the column name
        ' in whatever table holds it. TINYINT holds 0 to 255: a stored value such as 300 or -1
        ' makes the ALTER fail with an overflow, and the column keeps its old type.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) <> 'tinyint' AND NAME = 'CAJCAC')    ALTER TABLE CAC ALTER COLUMN CAJCAC TINYINT ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) <> 'tinyint' AND NAME = 'CAJCAJ')    ALTER TABLE CAJ ALTER COLUMN CAJCAJ TINYINT ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) <> 'tinyint' AND NAME = 'CAJPAG')    ALTER TABLE PAG ALTER COLUMN CAJPAG TINYINT ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) <> 'tinyint' AND NAME = 'CAJCFC')    ALTER TABLE CFC ALTER COLUMN CAJCFC TINYINT ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) <> 'tinyint' AND NAME = 'CAJCOB')    ALTER TABLE COB ALTER COLUMN CAJCOB TINYINT ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) <> 'tinyint' AND NAME = 'CAJCPC')    ALTER TABLE CPC ALTER COLUMN CAJCPC TINYINT ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) <> 'tinyint' AND NAME = 'CAJCRC')    ALTER TABLE CRC ALTER COLUMN CAJCRC TINYINT ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) <> 'tinyint' AND NAME = 'CAJUSU')    ALTER TABLE USU ALTER COLUMN CAJUSU TINYINT ", "", False, True)

        ' The check constraint CAJ_RESTRICCIONES is dropped so that CTRCAJ can be altered. NULLs
        ' are set to 0, the column becomes INT NOT NULL, and the constraint is added again WITH
        ' NOCHECK. NOCHECK matters here: rows just set to 0 fail ISNULL(CTRCAJ,0) > 0, so checking
        ' existing rows would reject the constraint. With NOCHECK, only later inserts and updates
        ' are checked.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'CTRCAJ') " &
            "BEGIN ALTER TABLE CAJ DROP CONSTRAINT CAJ_RESTRICCIONES UPDATE CAJ SET CTRCAJ = 0 WHERE CTRCAJ IS NULL ALTER TABLE CAJ ALTER COLUMN CTRCAJ INT NOT NULL ALTER TABLE CAJ WITH NOCHECK ADD CONSTRAINT CAJ_RESTRICCIONES CHECK (CODCAJ > 0 AND ISNULL(CAJCAJ,0) > 0 AND ISNULL(CTRCAJ,0) > 0 AND ISNULL(USUCAJ,'') > '') END ", "", False, True)

        ' The steps inside the batch run in a fixed order. DROP INDEX comes first, because SQL
        ' Server refuses ALTER COLUMN on a column an index depends on. NULL dates are then set to
        ' the literal in the string, which is the lowest value SMALLDATETIME accepts. After that
        ' the column becomes SMALLDATETIME NOT NULL and I_CRC_FEC is created again. The DROP
        ' relies on the FEC index statements above having created the index.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'FECCRC') " &
            "BEGIN DROP INDEX [CRC].[I_CRC_FEC] UPDATE CRC SET FECCRC = '01/01/1900' WHERE FECCRC IS NULL ALTER TABLE CRC ALTER COLUMN FECCRC SMALLDATETIME NOT NULL CREATE INDEX [I_CRC_FEC] ON [CRC]([FECCRC]) END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'FECCPC') " &
            "BEGIN DROP INDEX [CPC].[I_CPC_FEC] UPDATE CPC SET FECCPC = '01/01/1900' WHERE FECCPC IS NULL ALTER TABLE CPC ALTER COLUMN FECCPC SMALLDATETIME NOT NULL CREATE INDEX [I_CPC_FEC] ON [CPC]([FECCPC]) END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'FECCAC') " &
            "BEGIN DROP INDEX [CAC].[I_CAC_FEC] UPDATE CAC SET FECCAC = '01/01/1900' WHERE FECCAC IS NULL ALTER TABLE CAC ALTER COLUMN FECCAC SMALLDATETIME NOT NULL CREATE INDEX [I_CAC_FEC] ON [CAC]([FECCAC]) END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'FECCFC') " &
            "BEGIN DROP INDEX [CFC].[I_CFC_FEC] UPDATE CFC SET FECCFC = '01/01/1900' WHERE FECCFC IS NULL ALTER TABLE CFC ALTER COLUMN FECCFC SMALLDATETIME NOT NULL CREATE INDEX [I_CFC_FEC] ON [CFC]([FECCFC]) END ", "", False, True)

        ' The same four-step date conversion for CRP, CPP, CAP and CFP, which relies on their FEC
        ' indexes created earlier in this method.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'FECCRP') " &
            "BEGIN DROP INDEX [CRP].[I_CRP_FEC] UPDATE CRP SET FECCRP = '01/01/1900' WHERE FECCRP IS NULL ALTER TABLE CRP ALTER COLUMN FECCRP SMALLDATETIME NOT NULL CREATE INDEX [I_CRP_FEC] ON [CRP]([FECCRP]) END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'FECCPP') " &
            "BEGIN DROP INDEX [CPP].[I_CPP_FEC] UPDATE CPP SET FECCPP = '01/01/1900' WHERE FECCPP IS NULL ALTER TABLE CPP ALTER COLUMN FECCPP SMALLDATETIME NOT NULL CREATE INDEX [I_CPP_FEC] ON [CPP]([FECCPP]) END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'FECCAP') " &
            "BEGIN DROP INDEX [CAP].[I_CAP_FEC] UPDATE CAP SET FECCAP = '01/01/1900' WHERE FECCAP IS NULL ALTER TABLE CAP ALTER COLUMN FECCAP SMALLDATETIME NOT NULL CREATE INDEX [I_CAP_FEC] ON [CAP]([FECCAP]) END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'FECCFP') " &
            "BEGIN DROP INDEX [CFP].[I_CFP_FEC] UPDATE CFP SET FECCFP = '01/01/1900' WHERE FECCFP IS NULL ALTER TABLE CFP ALTER COLUMN FECCFP SMALLDATETIME NOT NULL CREATE INDEX [I_CFP_FEC] ON [CFP]([FECCFP]) END ", "", False, True)

        ' The EST columns have a default bound with SP_BINDEFAULT. It is unbound first because a
        ' bound default blocks the ALTER. Then NULL states become 'P', the column turns CHAR(1)
        ' NOT NULL, and DEF_P is bound again so that new rows inserted without a state still
        ' receive its value.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'ESTCRC') " &
            "BEGIN EXEC SP_UNBINDEFAULT 'CRC.ESTCRC' UPDATE CRC SET ESTCRC = 'P' WHERE ESTCRC IS NULL ALTER TABLE CRC ALTER COLUMN ESTCRC CHAR(1) NOT NULL EXEC SP_BINDEFAULT DEF_P,'CRC.ESTCRC'END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'ESTCPC') " &
            "BEGIN EXEC SP_UNBINDEFAULT 'CPC.ESTCPC' UPDATE CPC SET ESTCPC = 'P' WHERE ESTCPC IS NULL ALTER TABLE CPC ALTER COLUMN ESTCPC CHAR(1) NOT NULL EXEC SP_BINDEFAULT DEF_P,'CPC.ESTCPC'END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'ESTCAC') " &
            "BEGIN EXEC SP_UNBINDEFAULT 'CAC.ESTCAC' UPDATE CAC SET ESTCAC = 'P' WHERE ESTCAC IS NULL ALTER TABLE CAC ALTER COLUMN ESTCAC CHAR(1) NOT NULL EXEC SP_BINDEFAULT DEF_P,'CAC.ESTCAC'END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'ESTCFC') " &
            "BEGIN EXEC SP_UNBINDEFAULT 'CFC.ESTCFC' UPDATE CFC SET ESTCFC = 'P' WHERE ESTCFC IS NULL ALTER TABLE CFC ALTER COLUMN ESTCFC CHAR(1) NOT NULL EXEC SP_BINDEFAULT DEF_P,'CFC.ESTCFC'END ", "", False, True)

        ' The same unbind, fill, alter and rebind sequence for CRP, CPP, CAP and CFP.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'ESTCRP') " &
            "BEGIN EXEC SP_UNBINDEFAULT 'CRP.ESTCRP' UPDATE CRP SET ESTCRP = 'P' WHERE ESTCRP IS NULL ALTER TABLE CRP ALTER COLUMN ESTCRP CHAR(1) NOT NULL EXEC SP_BINDEFAULT DEF_P,'CRP.ESTCRP'END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'ESTCPP') " &
            "BEGIN EXEC SP_UNBINDEFAULT 'CPP.ESTCPP' UPDATE CPP SET ESTCPP = 'P' WHERE ESTCPP IS NULL ALTER TABLE CPP ALTER COLUMN ESTCPP CHAR(1) NOT NULL EXEC SP_BINDEFAULT DEF_P,'CPP.ESTCPP'END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'ESTCAP') " &
            "BEGIN EXEC SP_UNBINDEFAULT 'CAP.ESTCAP' UPDATE CAP SET ESTCAP = 'P' WHERE ESTCAP IS NULL ALTER TABLE CAP ALTER COLUMN ESTCAP CHAR(1) NOT NULL EXEC SP_BINDEFAULT DEF_P,'CAP.ESTCAP'END ", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'ESTCFP') " &
            "BEGIN EXEC SP_UNBINDEFAULT 'CFP.ESTCFP' UPDATE CFP SET ESTCFP = 'P' WHERE ESTCFP IS NULL ALTER TABLE CFP ALTER COLUMN ESTCFP CHAR(1) NOT NULL EXEC SP_BINDEFAULT DEF_P,'CFP.ESTCFP'END ", "", False, True)

        ' These conversions have no NULL fill before them. Each ALTER succeeds only if the column
        ' holds no NULLs; otherwise SQL Server rejects it and the column stays nullable until a
        ' later run. VARCHAR (20) sets the length in the same step.
        Sql(Quita_Un_Flag & " NAME = 'NRECRC') ALTER TABLE CRC ALTER COLUMN NRECRC VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'SRECRC') ALTER TABLE CRC ALTER COLUMN SRECRC VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'NRECPC') ALTER TABLE CPC ALTER COLUMN NRECPC VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'SRECPC') ALTER TABLE CPC ALTER COLUMN SRECPC VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'NRECAC') ALTER TABLE CAC ALTER COLUMN NRECAC VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'SRECAC') ALTER TABLE CAC ALTER COLUMN SRECAC VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'NRECFC') ALTER TABLE CFC ALTER COLUMN NRECFC VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'SRECFC') ALTER TABLE CFC ALTER COLUMN SRECFC VARCHAR (20) NOT NULL", "", False, True)

        ' The same NRE and SRE conversions for CRP, CPP, CAP and CFP.
        Sql(Quita_Un_Flag & " NAME = 'NRECRP') ALTER TABLE CRP ALTER COLUMN NRECRP VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'SRECRP') ALTER TABLE CRP ALTER COLUMN SRECRP VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'NRECPP') ALTER TABLE CPP ALTER COLUMN NRECPP VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'SRECPP') ALTER TABLE CPP ALTER COLUMN SRECPP VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'NRECAP') ALTER TABLE CAP ALTER COLUMN NRECAP VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'SRECAP') ALTER TABLE CAP ALTER COLUMN SRECAP VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'NRECFP') ALTER TABLE CFP ALTER COLUMN NRECFP VARCHAR (20) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'SRECFP') ALTER TABLE CFP ALTER COLUMN SRECFP VARCHAR (20) NOT NULL", "", False, True)

        ' DECIMAL(19,6) keeps six digits after the point and thirteen before it, so the largest
        ' value it stores is 9999999999999.999999, and a stored amount such as 12345678901234
        ' makes the conversion fail. The DES fill at the top ran only for CRC, CPC, CRP and CPP,
        ' and only when the DPP probe matched.
        Sql(Quita_Un_Flag & " NAME = 'DESCRC') ALTER TABLE CRC ALTER COLUMN DESCRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DESCPC') ALTER TABLE CPC ALTER COLUMN DESCPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DESCAC') ALTER TABLE CAC ALTER COLUMN DESCAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DESCFC') ALTER TABLE CFC ALTER COLUMN DESCFC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DESCRP') ALTER TABLE CRP ALTER COLUMN DESCRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DESCPP') ALTER TABLE CPP ALTER COLUMN DESCPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DESCAP') ALTER TABLE CAP ALTER COLUMN DESCAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DESCFP') ALTER TABLE CFP ALTER COLUMN DESCFP DECIMAL(19,6) NOT NULL", "", False, True)

        ' DPP amounts of all eight tables; the fill at the top covered CRC, CPC, CRP and CPP.
        Sql(Quita_Un_Flag & " NAME = 'DPPCRC') ALTER TABLE CRC ALTER COLUMN DPPCRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DPPCPC') ALTER TABLE CPC ALTER COLUMN DPPCPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DPPCAC') ALTER TABLE CAC ALTER COLUMN DPPCAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DPPCFC') ALTER TABLE CFC ALTER COLUMN DPPCFC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DPPCRP') ALTER TABLE CRP ALTER COLUMN DPPCRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DPPCPP') ALTER TABLE CPP ALTER COLUMN DPPCPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DPPCAP') ALTER TABLE CAP ALTER COLUMN DPPCAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DPPCFP') ALTER TABLE CFP ALTER COLUMN DPPCFP DECIMAL(19,6) NOT NULL", "", False, True)

        ' DCO amounts, with the same fill coverage as the DPP group.
        Sql(Quita_Un_Flag & " NAME = 'DCOCRC') ALTER TABLE CRC ALTER COLUMN DCOCRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DCOCPC') ALTER TABLE CPC ALTER COLUMN DCOCPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DCOCAC') ALTER TABLE CAC ALTER COLUMN DCOCAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DCOCFC') ALTER TABLE CFC ALTER COLUMN DCOCFC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DCOCRP') ALTER TABLE CRP ALTER COLUMN DCOCRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DCOCPP') ALTER TABLE CPP ALTER COLUMN DCOCPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DCOCAP') ALTER TABLE CAP ALTER COLUMN DCOCAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DCOCFP') ALTER TABLE CFP ALTER COLUMN DCOCFP DECIMAL(19,6) NOT NULL", "", False, True)

        ' BAI amounts; their fill at the top had its own probe on the same four tables.
        Sql(Quita_Un_Flag & " NAME = 'BAICRC') ALTER TABLE CRC ALTER COLUMN BAICRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'BAICPC') ALTER TABLE CPC ALTER COLUMN BAICPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'BAICAC') ALTER TABLE CAC ALTER COLUMN BAICAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'BAICFC') ALTER TABLE CFC ALTER COLUMN BAICFC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'BAICRP') ALTER TABLE CRP ALTER COLUMN BAICRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'BAICPP') ALTER TABLE CPP ALTER COLUMN BAICPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'BAICAP') ALTER TABLE CAP ALTER COLUMN BAICAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'BAICFP') ALTER TABLE CFP ALTER COLUMN BAICFP DECIMAL(19,6) NOT NULL", "", False, True)

        ' PRE and CAN columns of the eight tables from DRC to DFP are converted with no fill
        ' anywhere in this method, so NULLs in them leave the column nullable.
        Sql(Quita_Un_Flag & " NAME = 'PREDRC') ALTER TABLE DRC ALTER COLUMN PREDRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PREDPC') ALTER TABLE DPC ALTER COLUMN PREDPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PREDAC') ALTER TABLE DAC ALTER COLUMN PREDAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PREDFC') ALTER TABLE DFC ALTER COLUMN PREDFC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PREDRP') ALTER TABLE DRP ALTER COLUMN PREDRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PREDPP') ALTER TABLE DPP ALTER COLUMN PREDPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PREDAP') ALTER TABLE DAP ALTER COLUMN PREDAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PREDFP') ALTER TABLE DFP ALTER COLUMN PREDFP DECIMAL(19,6) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'CANDRC') ALTER TABLE DRC ALTER COLUMN CANDRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CANDPC') ALTER TABLE DPC ALTER COLUMN CANDPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CANDAC') ALTER TABLE DAC ALTER COLUMN CANDAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CANDFC') ALTER TABLE DFC ALTER COLUMN CANDFC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CANDRP') ALTER TABLE DRP ALTER COLUMN CANDRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CANDPP') ALTER TABLE DPP ALTER COLUMN CANDPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CANDAP') ALTER TABLE DAP ALTER COLUMN CANDAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CANDFP') ALTER TABLE DFP ALTER COLUMN CANDFP DECIMAL(19,6) NOT NULL", "", False, True)

        ' A single batch covering the eight UNI columns. For each table it acts only while the
        ' column is nullable, and it updates rows only if some UNI value is actually NULL. In that
        ' case the check constraint named TOTLINEA is dropped if OBJECT_ID finds it with type 'C',
        ' and the update trigger is disabled so that setting UNI to 1 does not fire it. The
        ' trigger is enabled again before the ALTER. Nullable columns without NULL rows go
        ' straight to the ALTER.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'UNIDRC') " &
            " BEGIN " &
            "	IF (SELECT COUNT(*) FROM DRC WHERE UNIDRC IS NULL) > 0 " &
            "	BEGIN " &
            "          IF OBJECT_ID('DRC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DRC DROP CONSTRAINT DRC_RESTRICCIONES_TOTLINEA " &
            "	   ALTER TABLE DRC DISABLE TRIGGER TR_DRC_UPD " &
            "	   UPDATE DRC SET UNIDRC = 1 WHERE UNIDRC IS NULL " &
            "	   ALTER TABLE DRC ENABLE TRIGGER TR_DRC_UPD " &
            "	END " &
            "	ALTER TABLE DRC ALTER COLUMN UNIDRC DECIMAL(19,6) NOT NULL " &
            "END " &
            "  IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'UNIDPC') " &
            " BEGIN " &
            "	IF (SELECT COUNT(*) FROM DPC WHERE UNIDPC IS NULL) > 0 " &
            "	BEGIN " &
            "          IF OBJECT_ID('DPC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DPC DROP CONSTRAINT DPC_RESTRICCIONES_TOTLINEA " &
            "	   ALTER TABLE DPC DISABLE TRIGGER TR_DPC_UPD " &
            "	   UPDATE DPC SET UNIDPC = 1 WHERE UNIDPC IS NULL " &
            "	   ALTER TABLE DPC ENABLE TRIGGER TR_DPC_UPD " &
            "	END " &
            "	ALTER TABLE DPC ALTER COLUMN UNIDPC DECIMAL(19,6) NOT NULL " &
            "END " &
            "  IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'UNIDAC') " &
            " BEGIN " &
            "	IF (SELECT COUNT(*) FROM DAC WHERE UNIDAC IS NULL) > 0 " &
            "	BEGIN " &
            "          IF OBJECT_ID('DAC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DAC DROP CONSTRAINT DAC_RESTRICCIONES_TOTLINEA " &
            "	   ALTER TABLE DAC DISABLE TRIGGER TR_DAC_UPD " &
            "	   UPDATE DAC SET UNIDAC = 1 WHERE UNIDAC IS NULL " &
            "	   ALTER TABLE DAC ENABLE TRIGGER TR_DAC_UPD " &
            "	END " &
            "	ALTER TABLE DAC ALTER COLUMN UNIDAC DECIMAL(19,6) NOT NULL " &
            "END " &
            "  IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'UNIDFC') " &
            " BEGIN " &
            "	IF (SELECT COUNT(*) FROM DFC WHERE UNIDFC IS NULL) > 0 " &
            "	BEGIN " &
            "          IF OBJECT_ID('DFC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DFC DROP CONSTRAINT DFC_RESTRICCIONES_TOTLINEA " &
            "	   ALTER TABLE DFC DISABLE TRIGGER TR_DFC_UPD " &
            "	   UPDATE DFC SET UNIDFC = 1 WHERE UNIDFC IS NULL " &
            "	   ALTER TABLE DFC ENABLE TRIGGER TR_DFC_UPD " &
            "	END " &
            "	ALTER TABLE DFC ALTER COLUMN UNIDFC DECIMAL(19,6) NOT NULL " &
            "END " &
            " " &
            "  IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'UNIDRP') " &
            " BEGIN " &
            "	IF (SELECT COUNT(*) FROM DRP WHERE UNIDRP IS NULL) > 0 " &
            "	BEGIN " &
            "          IF OBJECT_ID('DRP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DRP DROP CONSTRAINT DRP_RESTRICCIONES_TOTLINEA " &
            "	   ALTER TABLE DRP DISABLE TRIGGER TR_DRP_UPD " &
            "	   UPDATE DRP SET UNIDRP = 1 WHERE UNIDRP IS NULL " &
            "	   ALTER TABLE DRP ENABLE TRIGGER TR_DRP_UPD " &
            "	END " &
            "	ALTER TABLE DRP ALTER COLUMN UNIDRP DECIMAL(19,6) NOT NULL " &
            "END " &
            "  IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'UNIDPP') " &
            " BEGIN " &
            "	IF (SELECT COUNT(*) FROM DPP WHERE UNIDPP IS NULL) > 0 " &
            "	BEGIN " &
            "          IF OBJECT_ID('DPP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DPP DROP CONSTRAINT DPP_RESTRICCIONES_TOTLINEA " &
            "	   ALTER TABLE DPP DISABLE TRIGGER TR_DPP_UPD " &
            "	   UPDATE DPP SET UNIDPP = 1 WHERE UNIDPP IS NULL " &
            "	   ALTER TABLE DPP ENABLE TRIGGER TR_DPP_UPD " &
            "	END " &
            "	ALTER TABLE DPP ALTER COLUMN UNIDPP DECIMAL(19,6) NOT NULL " &
            "END " &
            "  IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'UNIDAP') " &
            " BEGIN " &
            "	IF (SELECT COUNT(*) FROM DAP WHERE UNIDAP IS NULL) > 0 " &
            "	BEGIN " &
            "          IF OBJECT_ID('DAP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DAP DROP CONSTRAINT DAP_RESTRICCIONES_TOTLINEA " &
            "	   ALTER TABLE DAP DISABLE TRIGGER TR_DAP_UPD " &
            "	   UPDATE DAP SET UNIDAP = 1 WHERE UNIDAP IS NULL " &
            "	   ALTER TABLE DAP ENABLE TRIGGER TR_DAP_UPD " &
            "	END " &
            "	ALTER TABLE DAP ALTER COLUMN UNIDAP DECIMAL(19,6) NOT NULL " &
            "END " &
            "  IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'UNIDFP') " &
            " BEGIN " &
            "	IF (SELECT COUNT(*) FROM DFP WHERE UNIDFP IS NULL) > 0 " &
            "	BEGIN " &
            "          IF OBJECT_ID('DFP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DFP DROP CONSTRAINT DFP_RESTRICCIONES_TOTLINEA " &
            "	   ALTER TABLE DFP DISABLE TRIGGER TR_DFP_UPD " &
            "	   UPDATE DFP SET UNIDFP = 1 WHERE UNIDFP IS NULL " &
            "	   ALTER TABLE DFP ENABLE TRIGGER TR_DFP_UPD " &
            "	END " &
            "	ALTER TABLE DFP ALTER COLUMN UNIDFP DECIMAL(19,6) NOT NULL " &
            "END " &
            " ", "", False, True)

        ' For PES in DRC the trigger stays disabled across both the UPDATE and the ALTER, and it
        ' is enabled inside the block only after the column has been converted.
        Sql(Quita_Un_Flag & " NAME = 'PESDRC') " &
            " BEGIN " &
            " ALTER TABLE DRC DISABLE TRIGGER TR_DRC_UPD " &
            "IF OBJECT_ID('DRC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DRC DROP CONSTRAINT DRC_RESTRICCIONES_TOTLINEA " &
            " UPDATE DRC SET PESDRC = 0 WHERE PESDRC IS NULL " &
            " ALTER TABLE DRC ALTER COLUMN PESDRC DECIMAL(19,6) NOT NULL " &
            " ALTER TABLE DRC ENABLE TRIGGER TR_DRC_UPD " &
            " END ", "", False, True)

        ' Sent outside the guard, so TR_DRC_UPD is enabled on every call, whatever state the
        ' guarded block above left it in.
        Sql("ALTER TABLE DRC ENABLE TRIGGER TR_DRC_UPD", "", False, True)

        ' The same bracketed PES conversion for DPC.
        Sql(Quita_Un_Flag & " NAME = 'PESDPC') " &
            " BEGIN " &
            " ALTER TABLE DPC DISABLE TRIGGER TR_DPC_UPD " &
            "IF OBJECT_ID('DPC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DPC DROP CONSTRAINT DPC_RESTRICCIONES_TOTLINEA " &
            " UPDATE DPC SET PESDPC = 0 WHERE PESDPC IS NULL " &
            " ALTER TABLE DPC ALTER COLUMN PESDPC DECIMAL(19,6) NOT NULL " &
            " ALTER TABLE DPC ENABLE TRIGGER TR_DPC_UPD " &
            " END ", "", False, True)

        ' Unconditional enable for TR_DPC_UPD, as for DRC.
        Sql("ALTER TABLE DPC ENABLE TRIGGER TR_DPC_UPD", "", False, True)

        ' The PES columns of DAC and DFC are converted with neither a fill nor a trigger bracket.
        Sql(Quita_Un_Flag & " NAME = 'PESDAC') ALTER TABLE DAC ALTER COLUMN PESDAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PESDFC') ALTER TABLE DFC ALTER COLUMN PESDFC DECIMAL(19,6) NOT NULL", "", False, True)

        ' The same bracketed PES conversion for DRP.
        Sql(Quita_Un_Flag & " NAME = 'PESDRP') " &
            " BEGIN " &
            " ALTER TABLE DRP DISABLE TRIGGER TR_DRP_UPD " &
            "IF OBJECT_ID('DRP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DRP DROP CONSTRAINT DRP_RESTRICCIONES_TOTLINEA " &
            " UPDATE DRP SET PESDRP = 0 WHERE PESDRP IS NULL " &
            " ALTER TABLE DRP ALTER COLUMN PESDRP DECIMAL(19,6) NOT NULL " &
            " ALTER TABLE DRP ENABLE TRIGGER TR_DRP_UPD " &
            " END ", "", False, True)

        ' Unconditional enable for TR_DRP_UPD.
        Sql("ALTER TABLE DRP ENABLE TRIGGER TR_DRP_UPD", "", False, True)

        ' The same bracketed PES conversion for DPP.
        Sql(Quita_Un_Flag & " NAME = 'PESDPP') " &
            " BEGIN " &
            " ALTER TABLE DPP DISABLE TRIGGER TR_DPP_UPD " &
            "IF OBJECT_ID('DPP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DPP DROP CONSTRAINT DPP_RESTRICCIONES_TOTLINEA " &
            " UPDATE DPP SET PESDPP = 0 WHERE PESDPP IS NULL " &
            " ALTER TABLE DPP ALTER COLUMN PESDPP DECIMAL(19,6) NOT NULL " &
            " ALTER TABLE DPP ENABLE TRIGGER TR_DPP_UPD " &
            " END ", "", False, True)

        Sql("ALTER TABLE DPP ENABLE TRIGGER TR_DPP_UPD", "", False, True)

        ' Plain PES conversions for DAP and DFP, without a fill.
        Sql(Quita_Un_Flag & " NAME = 'PESDAP') ALTER TABLE DAP ALTER COLUMN PESDAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'PESDFP') ALTER TABLE DFP ALTER COLUMN PESDFP DECIMAL(19,6) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'CODDRC') BEGIN IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPC_COD_LOT') DROP INDEX [DPC].[I_DPC_COD_LOT] ALTER TABLE DRC ALTER COLUMN CODDRC VARCHAR(15) NOT NULL END", "", False, True)
        ' CODDPC is a key column of I_DPC_COD_LOT, so that index is dropped before the ALTER. The
        ' COD_LOT index statements further down create it again.
        Sql(Quita_Un_Flag & " NAME = 'CODDPC') BEGIN IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPC_COD_LOT') DROP INDEX [DPC].[I_DPC_COD_LOT] ALTER TABLE DPC ALTER COLUMN CODDPC VARCHAR(15) NOT NULL END", "", False, True)
        ' CODDAC and CODDFC are altered directly. The DAC and DFC COD_LOT indexes are created only
        ' later, by statements placed after these ALTERs.
        Sql(Quita_Un_Flag & " NAME = 'CODDAC') ALTER TABLE DAC ALTER COLUMN CODDAC VARCHAR(15) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CODDFC') ALTER TABLE DFC ALTER COLUMN CODDFC VARCHAR(15) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'CODDRP') BEGIN IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPP_COD_LOT') DROP INDEX [DPP].[I_DPP_COD_LOT] ALTER TABLE DRP ALTER COLUMN CODDRP VARCHAR(15) NOT NULL END", "", False, True)
        ' The same drop-before-alter for CODDPP and I_DPP_COD_LOT, which is created again further
        ' down.
        Sql(Quita_Un_Flag & " NAME = 'CODDPP') BEGIN IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPP_COD_LOT') DROP INDEX [DPP].[I_DPP_COD_LOT] ALTER TABLE DPP ALTER COLUMN CODDPP VARCHAR(15) NOT NULL END", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CODDAP') ALTER TABLE DAP ALTER COLUMN CODDAP VARCHAR(15) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CODDFP') ALTER TABLE DFP ALTER COLUMN CODDFP VARCHAR(15) NOT NULL", "", False, True)

        ' ALM columns become INTEGER NOT NULL with no fill, so a NULL row leaves the column
        ' nullable.
        Sql(Quita_Un_Flag & " NAME = 'ALMDRC') ALTER TABLE DRC ALTER COLUMN ALMDRC INTEGER NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'ALMDPC') ALTER TABLE DPC ALTER COLUMN ALMDPC INTEGER NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'ALMDAC') ALTER TABLE DAC ALTER COLUMN ALMDAC INTEGER NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'ALMDFC') ALTER TABLE DFC ALTER COLUMN ALMDFC INTEGER NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'ALMDRP') ALTER TABLE DRP ALTER COLUMN ALMDRP INTEGER NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'ALMDPP') ALTER TABLE DPP ALTER COLUMN ALMDPP INTEGER NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'ALMDAP') ALTER TABLE DAP ALTER COLUMN ALMDAP INTEGER NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'ALMDFP') ALTER TABLE DFP ALTER COLUMN ALMDFP INTEGER NOT NULL", "", False, True)

        ' DT3, DT2 and DT1 are converted in that order for all eight tables. Fills exist only for
        ' DRC, DPC, DRP and DPP, from the probe block at the top.
        Sql(Quita_Un_Flag & " NAME = 'DT3DRC') ALTER TABLE DRC ALTER COLUMN DT3DRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT3DPC') ALTER TABLE DPC ALTER COLUMN DT3DPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT3DAC') ALTER TABLE DAC ALTER COLUMN DT3DAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT3DFC') ALTER TABLE DFC ALTER COLUMN DT3DFC DECIMAL(19,6) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'DT3DRP') ALTER TABLE DRP ALTER COLUMN DT3DRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT3DPP') ALTER TABLE DPP ALTER COLUMN DT3DPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT3DAP') ALTER TABLE DAP ALTER COLUMN DT3DAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT3DFP') ALTER TABLE DFP ALTER COLUMN DT3DFP DECIMAL(19,6) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'DT2DRC') ALTER TABLE DRC ALTER COLUMN DT2DRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT2DPC') ALTER TABLE DPC ALTER COLUMN DT2DPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT2DAC') ALTER TABLE DAC ALTER COLUMN DT2DAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT2DFC') ALTER TABLE DFC ALTER COLUMN DT2DFC DECIMAL(19,6) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'DT2DRP') ALTER TABLE DRP ALTER COLUMN DT2DRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT2DPP') ALTER TABLE DPP ALTER COLUMN DT2DPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT2DAP') ALTER TABLE DAP ALTER COLUMN DT2DAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT2DFP') ALTER TABLE DFP ALTER COLUMN DT2DFP DECIMAL(19,6) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'DT1DRC') ALTER TABLE DRC ALTER COLUMN DT1DRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT1DPC') ALTER TABLE DPC ALTER COLUMN DT1DPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT1DAC') ALTER TABLE DAC ALTER COLUMN DT1DAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT1DFC') ALTER TABLE DFC ALTER COLUMN DT1DFC DECIMAL(19,6) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'DT1DRP') ALTER TABLE DRP ALTER COLUMN DT1DRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT1DPP') ALTER TABLE DPP ALTER COLUMN DT1DPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT1DAP') ALTER TABLE DAP ALTER COLUMN DT1DAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'DT1DFP') ALTER TABLE DFP ALTER COLUMN DT1DFP DECIMAL(19,6) NOT NULL", "", False, True)

        ' TOT conversions for all eight tables; the first fill block covered every one of them
        ' when its probe matched.
        Sql(Quita_Un_Flag & " NAME = 'TOTDRC') ALTER TABLE DRC ALTER COLUMN TOTDRC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'TOTDPC') ALTER TABLE DPC ALTER COLUMN TOTDPC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'TOTDAC') ALTER TABLE DAC ALTER COLUMN TOTDAC DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'TOTDFC') ALTER TABLE DFC ALTER COLUMN TOTDFC DECIMAL(19,6) NOT NULL", "", False, True)

        Sql(Quita_Un_Flag & " NAME = 'TOTDRP') ALTER TABLE DRP ALTER COLUMN TOTDRP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'TOTDPP') ALTER TABLE DPP ALTER COLUMN TOTDPP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'TOTDAP') ALTER TABLE DAP ALTER COLUMN TOTDAP DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'TOTDFP') ALTER TABLE DFP ALTER COLUMN TOTDFP DECIMAL(19,6) NOT NULL", "", False, True)

        ' DMO columns: one DECIMAL amount, one VARCHAR(15) code and two INTEGER columns, none with
        ' a prior fill.
        Sql(Quita_Un_Flag & " NAME = 'CANDMO') ALTER TABLE DMO ALTER COLUMN CANDMO DECIMAL(19,6) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'CODDMO') ALTER TABLE DMO ALTER COLUMN CODDMO VARCHAR(15) NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'AORDMO') ALTER TABLE DMO ALTER COLUMN AORDMO INTEGER NOT NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'ADEDMO') ALTER TABLE DMO ALTER COLUMN ADEDMO INTEGER NOT NULL", "", False, True)

        ' Unlike the probe-driven fills, this update runs on every call. Its WHERE clause limits
        ' it to NULL rows, so after the first run it changes nothing. It must stay before the
        ' IVAART conversion that follows it.
        Sql("UPDATE ART SET IVAART = '1' WHERE IVAART IS NULL", "", False, True)
        Sql(Quita_Un_Flag & " NAME = 'IVAART') ALTER TABLE ART ALTER COLUMN IVAART CHAR(1) NOT NULL", "", False, True)

        ' Creates I_DPC_COD_LOT again after the CODDPC conversion dropped it, and adds the DAC and
        ' DFC equivalents if they are absent. These statements come after the COD conversions so
        ' that none of the indexes is in the way of an ALTER.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPC_COD_LOT') CREATE INDEX [I_DPC_COD_LOT] ON [DPC]([CODDPC],[LOTDPC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DAC_COD_LOT') CREATE INDEX [I_DAC_COD_LOT] ON [DAC]([CODDAC],[LOTDAC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DFC_COD_LOT') CREATE INDEX [I_DFC_COD_LOT] ON [DFC]([CODDFC],[LOTDFC])", "", False, True)
        ' Index keyed on AodDac that includes document, type, code, quantity, lot, units and
        ' weight, so queries by AodDac can be answered from the index alone.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DAC_LOTCANPES') CREATE NONCLUSTERED INDEX [I_DAC_LOTCANPES] ON [dbo].[DAC] ([AodDac]) INCLUDE ([DocDac],[TipDac],[CdcDac],[CodDac],[CanDac],[LotDac],[UniDac],[PesDac])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DAC_LOTCANPES') CREATE NONCLUSTERED INDEX [I_DAC_LOTCANPES] ON [dbo].[DAC] ([AodDac]) INCLUDE ([DocDac],[TipDac],[CdcDac],[CodDac],[CanDac],[LotDac],[UniDac],[PesDac])", "", False, True)
        ' Indexes on the EST column of CPC and CPP that include the document key, for queries
        ' filtering by state.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CPC_EST') CREATE NONCLUSTERED INDEX [I_CPC_EST] ON [dbo].[CPC] ([EstCpc]) INCLUDE ([DocCpc],[TipCpc],[NumCpc])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CPP_EST') CREATE NONCLUSTERED INDEX [I_CPP_EST] ON [dbo].[CPP] ([EstCpp]) INCLUDE ([DocCpp],[TipCpp],[NumCpp])", "", False, True)

        ' Creates I_DPP_COD_LOT again after the CODDPP conversion, and adds the DAP and DFP
        ' equivalents if absent.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPP_COD_LOT') CREATE INDEX [I_DPP_COD_LOT] ON [DPP]([CODDPP],[LOTDPP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DAP_COD_LOT') CREATE INDEX [I_DAP_COD_LOT] ON [DAP]([CODDAP],[LOTDAP])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DFP_COD_LOT') CREATE INDEX [I_DFP_COD_LOT] ON [DFP]([CODDFP],[LOTDFP])", "", False, True)

        ' Float-to-decimal conversions: the probe matches only while TYPE_NAME reports 'float', so
        ' after one run the column reports 'decimal' and is skipped. A float of 10 to the 13th or
        ' more in magnitude does not fit DECIMAL(19,6), and the ALTER then fails.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'PORROY') ALTER TABLE ROY ALTER COLUMN PORROY DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'HIPVCRC') ALTER TABLE CRC ALTER COLUMN HIPVCRC DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'HFPVCRC') ALTER TABLE CRC ALTER COLUMN HFPVCRC DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'CUESALDES') ALTER TABLE DES ALTER COLUMN CUESALDES DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'UNIFABDES') ALTER TABLE DES ALTER COLUMN UNIFABDES DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'CAJDPK') ALTER TABLE DPK ALTER COLUMN CAJDPK DECIMAL(19,6)", "", False, True)

        ' Each DPL column is probed and converted on its own, so one failing column does not stop
        ' the others in later statements.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'CANDPL') ALTER TABLE DPL ALTER COLUMN CANDPL DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'CAJDPL') ALTER TABLE DPL ALTER COLUMN CAJDPL DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'DIXDPL') ALTER TABLE DPL ALTER COLUMN DIXDPL DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'DIYDPL') ALTER TABLE DPL ALTER COLUMN DIYDPL DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'DIZDPL') ALTER TABLE DPL ALTER COLUMN DIZDPL DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'MT3DPL') ALTER TABLE DPL ALTER COLUMN MT3DPL DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'PENDPL') ALTER TABLE DPL ALTER COLUMN PENDPL DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'PEBDPL') ALTER TABLE DPL ALTER COLUMN PEBDPL DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'CANDRR') ALTER TABLE DRR ALTER COLUMN CANDRR DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'ASIDRR') ALTER TABLE DRR ALTER COLUMN ASIDRR DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'PORENTFARM') ALTER TABLE ENTFARM ALTER COLUMN PORENTFARM DECIMAL(19,6)", "", False, True)
        ' These probes use mixed-case names. Under a case-insensitive collation they match the
        ' catalog whatever the stored case; under a case-sensitive one the case must match
        ' exactly.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'VtmAge') ALTER TABLE AGE ALTER COLUMN VtmAge DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'CmmAge') ALTER TABLE AGE ALTER COLUMN CmmAge DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'RtmAge') ALTER TABLE AGE ALTER COLUMN RtmAge DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'Lc1Age') ALTER TABLE AGE ALTER COLUMN Lc1Age DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'Lc2Age') ALTER TABLE AGE ALTER COLUMN Lc2Age DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'Lc3Age') ALTER TABLE AGE ALTER COLUMN Lc3Age DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'Lc4Age') ALTER TABLE AGE ALTER COLUMN Lc4Age DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'Lc5Age') ALTER TABLE AGE ALTER COLUMN Lc5Age DECIMAL(19,6)", "", False, True)

        ' The ARA columns have a bound default that is unbound before the ALTER, the same way as
        ' for the EST columns.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'PSCARA') BEGIN EXEC SP_UNBINDEFAULT 'ARA.PSCARA' ALTER TABLE ARA ALTER COLUMN PSCARA DECIMAL(19,6) END", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'PSPARA') BEGIN EXEC SP_UNBINDEFAULT 'ARA.PSPARA' ALTER TABLE ARA ALTER COLUMN PSPARA DECIMAL(19,6) END", "", False, True)

        ' FPA amounts, converted one column at a time under the float probe.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'MIFFPA') ALTER TABLE FPA ALTER COLUMN MIFFPA DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'MIVFPA') ALTER TABLE FPA ALTER COLUMN MIVFPA DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'IMP3ART') ALTER TABLE ART ALTER COLUMN IMP3ART DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'PGAS1BCO') ALTER TABLE BCO ALTER COLUMN PGAS1BCO DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'PORO_ENT') ALTER TABLE O_ENT ALTER COLUMN PORO_ENT DECIMAL(19,6)", "", False, True)

        ' The three BAI amounts of CFP under the same float rule.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'BAI1CFP') ALTER TABLE CFP ALTER COLUMN BAI1CFP DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'BAI2CFP') ALTER TABLE CFP ALTER COLUMN BAI2CFP DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'BAI3CFP') ALTER TABLE CFP ALTER COLUMN BAI3CFP DECIMAL(19,6)", "", False, True)

        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'IM2FPACLI') ALTER TABLE CLI ALTER COLUMN IM2FPACLI DECIMAL(19,6)", "", False, True)
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE TYPE_NAME(XTYPE) = 'float' AND NAME = 'DC1CLI') ALTER TABLE CLI ALTER COLUMN DC1CLI DECIMAL(19,6)", "", False, True)

        ' Adds a primary key on DRNACU only when no index named I_ACU exists. SQL Server rejects
        ' it if DRNACU is nullable or holds duplicate values, and in that case the next run tries
        ' again.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_ACU') ALTER TABLE ACU ADD CONSTRAINT I_ACU PRIMARY KEY ([DRNACU])", "", False, True)

        ' NULL accounts become empty strings before the ALTER. I_DAS_CUE_FEC is dropped because it
        ' covers CUEDAS, then built again on CUEDAS and FECDAS. The DROP expects that index to
        ' exist whenever the column is still nullable.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'CUEDAS') " &
            " BEGIN " &
            "    UPDATE DAS SET CUEDAS = '' WHERE CUEDAS IS NULL " &
            "    DROP INDEX [DAS].[I_DAS_CUE_FEC] " &
            "    ALTER TABLE DAS ALTER COLUMN CUEDAS CHAR (10) NOT NULL " &
            "    CREATE INDEX [I_DAS_CUE_FEC] ON [DAS]([CUEDAS],[FECDAS]) " &
            " END ", "", False, True)

        ' IMPDAS is filled with 0 and made NOT NULL in one guarded batch, so the fill and the
        ' ALTER always run together.
        Sql("IF EXISTS (SELECT NAME FROM SYSCOLUMNS WHERE OBJECT_NAME(ID) = SUBSTRING(NAME,4,3) AND ISNULLABLE = 1 AND NAME = 'IMPDAS') " &
            " BEGIN " &
            "    UPDATE DAS SET IMPDAS = 0 WHERE IMPDAS IS NULL " &
            "    ALTER TABLE DAS ALTER COLUMN IMPDAS DECIMAL(19,6) NOT NULL " &
            " END ", "", False, True)

        ' Keeps the CAC table index in step with the TPVTACSIS parameter on each call: it is built
        ' when the value is "M" and dropped otherwise, so changing the parameter and running again
        ' adds or removes it.
        If Par("TPVTACSIS") = "M" Then
            Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAC_MESA') CREATE INDEX [I_CAC_MESA] ON [CAC]([MESACAC],[ESTCAC])", "", False, True)
        Else
            Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CAC_MESA') DROP INDEX [CAC].[I_CAC_MESA]", "", False, True)
        End If

        ' Indexes on the CLI and FEE columns of CDCTC.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CDCTC_CLI') CREATE INDEX [I_CDCTC_CLI] ON [CDCTC]([CLICDCTC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CDCTC_FEE') CREATE INDEX [I_CDCTC_FEE] ON [CDCTC]([FEECDCTC])", "", False, True)
        ' Runs after the earlier drop of this same index name, so this statement decides whether
        ' I_DDCTC_MOD exists when the method returns.
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DDCTC_MOD') CREATE INDEX [I_DDCTC_MOD] ON [DDCTC]([MODDDCTC])", "", False, True)
        Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DDCTC_NUMO') CREATE INDEX [I_DDCTC_NUMO] ON [DDCTC]([NUMODDCTC])", "", False, True)

        ' Skipped for the CCH, CELDA, PROFESA and IXNERIO installations.
        If (Empresa("CCH") = True Or Empresa("CELDA") = True Or Empresa("PROFESA") = True) = False And Empresa("IXNERIO") = False Then
            ' The SQL builds I_DPC_DF1 only when DPC holds at least one row whose DF1CDPC is
            ' neither NULL nor 0 (ISNULL maps NULL to 0). On a database without such rows no index
            ' is made, and the next run tests again.
            Sql("IF (SELECT COUNT(*) FROM DPC WHERE ISNULL(DF1CDPC,0) <> 0) > 0 " &
                "	IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPC_DF1')" &
                "		CREATE INDEX [I_DPC_DF1] ON [DPC]([DF1CDPC],[DF1TDPC],[DF1DDPC],[DF1LDPC])", "", False, True)
        End If

        ' Reduce_Log_Mdf(True) runs only if one of the NULL-fill blocks at the top executed. The
        ' conversions sent later through Sql do not set Hay_Alter, so on their own they do not
        ' trigger this call.
        If Hay_Alter = True Then Reduce_Log_Mdf(True)

        ' Extra columns are added to CLI, DAC, DFC and CPP only when Empresa returns True for the
        ' name given. Each test counts SYSCOLUMNS rows with that column name in the whole
        ' database, so a column of the same name in another table would also stop the ADD.
        If Empresa("ORTO") = True Then

            ' ADD without NOT NULL or a default creates nullable columns, so existing CLI rows
            ' read NULL in them.
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'F_FNACLI') ALTER TABLE CLI ADD F_FNACLI SMALLDATETIME ", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'F_SEXCLI') ALTER TABLE CLI ADD F_SEXCLI CHAR(1)", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'F_PROCLI') ALTER TABLE CLI ADD F_PROCLI CHAR(35)", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'F_NSSCLI') ALTER TABLE CLI ADD F_NSSCLI CHAR(15)", "", False, True)

            ' O_ENTDAC is added as SMALLINT, with the same count-based guard as the CLI columns.
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_ENTDAC') ALTER TABLE DAC ADD O_ENTDAC SMALLINT", "", False, True)

            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_PV1DAC') ALTER TABLE DAC ADD O_PV1DAC DECIMAL(19,6)", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_ESTRDAC') ALTER TABLE DAC ADD O_ESTRDAC CHAR(1)", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_IMP3DAC') ALTER TABLE DAC ADD O_IMP3DAC DECIMAL(19,6)", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_MOTRDAC') ALTER TABLE DAC ADD O_MOTRDAC CHAR(3)", "", False, True)

            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_PV1DAC') ALTER TABLE DAC ADD O_PV1DAC DECIMAL(19,6)", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_PV2DAC') ALTER TABLE DAC ADD O_PV2DAC DECIMAL(19,6)", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_TREDAC') ALTER TABLE DAC ADD O_TREDAC CHAR(1)", "", False, True)
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_TREDFC') ALTER TABLE DFC ADD O_TREDFC CHAR(1)", "", False, True)
            ' The last added column is a single CHAR(1) on CPP; like the others it is created only
            ' once, because after the first run the count is no longer 0.
            Sql("IF 0 = (SELECT COUNT(*) FROM SYSCOLUMNS WHERE NAME = 'O_URGCPP') ALTER TABLE CPP ADD O_URGCPP CHAR(1)", "", False, True)

        End If

    End Sub

End Module
