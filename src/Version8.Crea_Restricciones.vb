Partial Module Version8

    ''' <summary>
    ''' Rebuilds the check constraints, foreign keys and lot indexes that keep the sales,
    ''' purchasing, stock, accounting and costing tables consistent. It does nothing unless
    ''' SqlServer is set. Check constraints are always dropped and then added again, so running the
    ''' routine twice gives the same result and a changed rule replaces the old one. Foreign keys
    ''' are usually added only when OBJECT_ID finds no constraint with that name, so an existing key
    ''' keeps its old definition even if the text here changes. Every constraint is added WITH
    ''' NOCHECK: rows already stored are not tested and stay as they are, while new inserts and
    ''' updates must pass.
    ''' </summary>
    Public Sub Crea_Restricciones()

        ' Every statement below is built as text and passed to Sql one at a time, in the order
        ' written. Order matters here in two ways. First, each check is dropped before it is added
        ' again under the same name. Second, the blocks that remove keys for particular companies
        ' or parameter values come after the blocks that create those keys, so the removal is what
        ' is left at the end of a run.
        If SqlServer Then

            ' GuardaFic is reused by every gated block. Each block sets it to True before its own
            ' test, so one table's result never carries into the next. A new gated block must
            ' reset it the same way, or it inherits the value left by the block before it.
            Dim GuardaFic As Boolean
            ' PrefRestr and PostRestr are empty for every company except the one tested just
            ' before the CAC check. By default the concatenation therefore leaves the CAC
            ' condition text exactly as written.
            Dim PrefRestr As String
            Dim PostRestr As String
            ' nomtab holds a table name inside the loops. Column and constraint names are built by
            ' concatenation: with nomtab "DRC", KOU & nomtab becomes KOUDRC and the constraint is
            ' DRC_RESTRICCIONES_UNIDADES_PESO. A table added to a loop must follow the same column
            ' naming pattern, or its ALTER statement fails.
            Dim nomtab As String = ""
            ' sentencia is set and read only inside the RESTOTLIN branch. There it carries the
            ' tolerance literal into every line total check.
            Dim sentencia As String = ""
            ' Ind is the loop counter. The largest loop runs to 9, so a Short is ample.
            Dim Ind As Short

            ' OBJECT_ID with type 'C' matches only check constraints. The conditional drop lets
            ' the ADD that follows reuse the same name without a duplicate-name error.
            Sql("IF OBJECT_ID('WCPE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE WCPE DROP CONSTRAINT WCPE_RESTRICCIONES",
                 "", False, True)

            ' WITH NOCHECK: existing rows with NUMWCPE of 0 or less stay, and SQL Server marks the
            ' constraint as not trusted for query optimisation.
            Sql("ALTER TABLE WCPE WITH NOCHECK ADD CONSTRAINT WCPE_RESTRICCIONES CHECK (NUMWCPE > 0)",
                "", False, True)

            ' WDPE needs both a positive number and a positive line. Example: NUMWDPE 5 with
            ' LINWDPE 0 is rejected, while NUMWDPE 5 with LINWDPE 1 passes. Like the WCPE check,
            ' this one has no replacement test and is rebuilt on every run.
            Sql("IF OBJECT_ID('WDPE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE WDPE DROP CONSTRAINT WDPE_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE WDPE WITH NOCHECK ADD CONSTRAINT WDPE_RESTRICCIONES CHECK (NUMWDPE > 0 AND LINWDPE > 0)",
                "", False, True)

            ' The AFC, AFP and AGC checks use the same unconditional drop and add pair. They are
            ' rebuilt whatever Haz_Susti_Tablas and Se_Sustituye_Tabla report.
            Sql("IF OBJECT_ID('AFC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE AFC DROP CONSTRAINT AFC_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE AFC WITH NOCHECK ADD CONSTRAINT AFC_RESTRICCIONES CHECK (NUMAFC > 0)",
                "", False, True)


            Sql("IF OBJECT_ID('AFP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE AFP DROP CONSTRAINT AFP_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE AFP WITH NOCHECK ADD CONSTRAINT AFP_RESTRICCIONES CHECK (NUMAFP > 0)",
                "", False, True)

            ' Both AGEAGC and NUMAGC must be above 0. If either is NULL, that comparison is
            ' unknown and the row is accepted, because a CHECK rejects only a false result.
            Sql("IF OBJECT_ID('AGC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE AGC DROP CONSTRAINT AGC_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE AGC WITH NOCHECK ADD CONSTRAINT AGC_RESTRICCIONES CHECK (AGEAGC > 0 AND NUMAGC > 0)",
                "", False, True)


            ' GuardaFic decides whether the table's own constraint is rebuilt. It is false only
            ' when table replacement is active and this table is one being replaced. With
            ' Haz_Susti_Tablas off, the constraint is always rebuilt.
            GuardaFic = True
            ' The tests are nested, so Se_Sustituye_Tabla is never called when Haz_Susti_Tablas is
            ' false.
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("AGE") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then


                ' The drop is inside the GuardaFic block. When AGE is skipped, any
                ' AGE_RESTRICCIONES already on the table stays exactly as it was.
                Sql("IF OBJECT_ID('AGE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE AGE DROP CONSTRAINT AGE_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE AGE WITH NOCHECK ADD CONSTRAINT AGE_RESTRICCIONES CHECK (CODAGE > 0)",
                    "", False, True)

            End If

            ' AGV has no replacement test. Its check is rebuilt even on a run that skips AGE.
            Sql("IF OBJECT_ID('AGV_RESTRICCIONES','C') IS NOT NULL ALTER TABLE AGV DROP CONSTRAINT AGV_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE AGV WITH NOCHECK ADD CONSTRAINT AGV_RESTRICCIONES CHECK (CODAGV > 0 AND AGEAGV > 0)",
                "", False, True)

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("ALM") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' The drop sits outside the ALMACENALFA branch. Switching that setting between
                ' runs therefore replaces one form of the rule with the other under the same name.
                Sql("IF OBJECT_ID('ALM_RESTRICCIONES','C') IS NOT NULL ALTER TABLE ALM DROP CONSTRAINT ALM_RESTRICCIONES",
                    "", False, True)
                ' Accesos_Varios is searched for the text "ALMACENALFA=1" anywhere in the string.
                ' When it is found, warehouse codes are text and only need to be non-empty.
                ' Otherwise they are numeric and must be positive.
                If InStr(Accesos_Varios, "ALMACENALFA=1") > 0 Then

                    ' CODALM <> '' rejects an empty code. Because trailing spaces are ignored, it
                    ' rejects an all-space code too. A NULL code gives unknown and passes.
                    Sql("ALTER TABLE ALM WITH NOCHECK ADD CONSTRAINT ALM_RESTRICCIONES CHECK (CODALM <> '')",
                        "", False, True)

                Else

                    ' With numeric codes, 0 and any negative code fail. Example: CODALM 3 passes
                    ' and CODALM 0 is rejected.
                    Sql("ALTER TABLE ALM WITH NOCHECK ADD CONSTRAINT ALM_RESTRICCIONES CHECK (CODALM > 0)",
                        "", False, True)

                End If

            End If

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("ARA") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' The ARA drop and add run only when ARA is not being replaced. The ARA gate
                ' further down also decides whether the lot foreign keys are created.
                Sql("IF OBJECT_ID('ARA_RESTRICCIONES','C') IS NOT NULL ALTER TABLE ARA DROP CONSTRAINT ARA_RESTRICCIONES",
                    "", False, True)

                ' Comparing with '' makes an empty code fail. SQL Server ignores trailing spaces
                ' in string comparison, so a code made only of spaces fails too. A NULL code is
                ' not rejected.
                Sql("ALTER TABLE ARA WITH NOCHECK ADD CONSTRAINT ARA_RESTRICCIONES CHECK (ARTARA > '')",
                    "", False, True)

            End If

            ' ARACO is rebuilt on every run and has no replacement test, even though ARA has one.
            Sql("IF OBJECT_ID('ARACO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE ARACO DROP CONSTRAINT ARACO_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE ARACO WITH NOCHECK ADD CONSTRAINT ARACO_RESTRICCIONES CHECK (MODARACO > '')",
                 "", False, True)

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("ART") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' The ART drop and add run only when ART is not being replaced. The GLOART rule
                ' below is nested in the same block, so skipping ART also skips
                ' ART_RESTRICCIONES_GLOART.
                Sql("IF OBJECT_ID('ART_RESTRICCIONES','C') IS NOT NULL ALTER TABLE ART DROP CONSTRAINT ART_RESTRICCIONES",
                    "", False, True)

                ' Article codes must be non-empty and must not contain a carriage return, a tab or
                ' '*'. In T-SQL LIKE, '*' is an ordinary character, so '%*%' matches any asterisk.
                Sql("ALTER TABLE ART WITH NOCHECK ADD CONSTRAINT ART_RESTRICCIONES " &
                    "CHECK (CODART > '' AND NOT (CODART LIKE '%'+CHAR(13)+'%' OR CODART LIKE '%'+CHAR(9)+'%' OR CODART LIKE '%*%' ) )",
                    "", False, True)

                ' Only when lots are enabled: GLOART must be 'S' or 'N'. ISNULL turns NULL into
                ' '', which is not in the list, so NULL is rejected.
                If Par("LOT") = "S" Then


                    ' This drop is inside the LOT test. When LOT is not 'S', an existing
                    ' ART_RESTRICCIONES_GLOART is neither dropped nor rebuilt, and it keeps
                    ' whatever rule it had.
                    Sql("IF OBJECT_ID('ART_RESTRICCIONES_GLOART','C') IS NOT NULL ALTER TABLE ART " &
                        "DROP CONSTRAINT ART_RESTRICCIONES_GLOART",
                         "", False, True)

                    ' Example: GLOART 'S' or 'N' passes and 'X' is rejected. Whether a lower-case
                    ' 's' matches depends on the column collation.
                    Sql("ALTER TABLE ART WITH NOCHECK ADD CONSTRAINT ART_RESTRICCIONES_GLOART " &
                        "CHECK (ISNULL(GLOART,'') IN ('S','N') )",
                         "", False, True)
                End If

            End If

            ' The rebuild of ART_UPC_RESTRICCIONES is gated on the ALM replacement test.
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("ALM") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then
                ' For these companies, an article with nonzero PMCART must have nonzero UPCART,
                ' unless INVART is 'N'. Example: UPCART 0, PMCART 3.5, INVART 'S' is rejected,
                ' while the same row with INVART 'N' passes.
                If Empresa("DALTATIA") Or Empresa("IXNERIO") Then

                    ' The drop is inside the company test as well. For any other company, an
                    ' ART_UPC_RESTRICCIONES created on an earlier run is left in place.
                    Sql("IF OBJECT_ID('ART_UPC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE ART DROP CONSTRAINT ART_UPC_RESTRICCIONES",
                        "", False, True)

                    ' With NULLs the logic changes. UPCART 0, PMCART 3.5 and INVART NULL give
                    ' FALSE OR UNKNOWN, which is unknown, so that row is accepted. A NULL UPCART
                    ' or PMCART also makes the first part unknown, unless INVART is 'N', which
                    ' makes the whole expression true.
                    Sql("ALTER TABLE ART WITH NOCHECK ADD CONSTRAINT ART_UPC_RESTRICCIONES " &
                        "CHECK (NOT (UPCART = 0 AND PMCART <> 0) OR INVART = 'N')",
                         "", False, True)

                End If
            End If


            ' BCO follows the usual gated pattern. When BCO is being replaced, its existing check
            ' is left untouched.
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("BCO") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                Sql("IF OBJECT_ID('BCO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE BCO DROP CONSTRAINT BCO_RESTRICCIONES",
                    "", False, True)

                ' CODBCO is compared as text. An empty or all-space code fails and a NULL code
                ' passes.
                Sql("ALTER TABLE BCO WITH NOCHECK ADD CONSTRAINT BCO_RESTRICCIONES CHECK " &
                    "(CODBCO > '')",
                    "", False, True)

            End If

            ' For this company the document prefix test becomes ((prefix IN ('AL','TI') OR first
            ' letter 'A') AND ...). PrefRestr opens the extra parenthesis and PostRestr closes it,
            ' so the OR covers only the prefix test and not the rest of the conditions. The two
            ' strings must be changed together, or the SQL will have unbalanced brackets.
            PrefRestr = ""
            PostRestr = ""
            ' Example for that company: the check text begins ((SUBSTRING(DOCCAC,1,2) IN
            ' ('AL','TI')  OR SUBSTRING(DOCCAC,1,1) = 'A') AND TIPCAC > '' and ends with one
            ' closing bracket. A DOCCAC of 'AB01' passes there. For every other company the same
            ' value fails the prefix test.
            If Empresa("PIZZA") Then
                PrefRestr = "("
                PostRestr = " OR SUBSTRING(DOCCAC,1,1) = 'A')"
            End If

            ' CAC has no replacement test. ESTCAC NOT IN ('', ' ') rejects any all-blank status,
            ' because SQL Server ignores trailing spaces and both list items then equal it.
            ' Whether lower-case prefixes such as 'al' match the IN list depends on the collation.
            Sql("IF OBJECT_ID('CAC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CAC DROP CONSTRAINT CAC_RESTRICCIONES",
                "", False, True)

            ' Delivery note header: the document prefix must be AL or TI, and NUMCAC must be from
            ' 1 to 9999998. Client, address, payment form and agent must all be positive. A NULL
            ' in any of these columns makes the comparison unknown, and a CHECK accepts unknown.
            Sql("ALTER TABLE CAC WITH NOCHECK ADD CONSTRAINT CAC_RESTRICCIONES CHECK " & PrefRestr &
                "(SUBSTRING(DOCCAC,1,2) IN ('AL','TI') " & PostRestr &
                " AND TIPCAC > '' AND NUMCAC > 0 AND NUMCAC < 9999999 AND CLICAC > 0 AND DIECAC > 0 " &
                "AND FPACAC > 0 AND AGECAC > 0 AND ESTCAC NOT IN ('', ' ') " &
                ")",
                "", False, True)

            ' MCA follows the gated pattern. Its drop and add are both skipped when MCA is being
            ' replaced.
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("MCA") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' Example: CODMCA 1, CAJMCA 2, CTRMCA 1, ASIMCA 1, ASFMCA 1 and USUMCA 'X1' pass.
                ' The same row with CAJMCA NULL fails, because ISNULL turns it into 0 and 0 > 0 is
                ' false.
                Sql("IF OBJECT_ID('MCA_RESTRICCIONES','C') IS NOT NULL ALTER TABLE MCA DROP CONSTRAINT MCA_RESTRICCIONES",
                    "", False, True)

                ' Wrapping each nullable column in ISNULL turns a missing value into 0 or '',
                ' which fails the test. A plain comparison on a NULL column would be unknown, and
                ' the CHECK would accept the row.
                Sql("ALTER TABLE MCA WITH NOCHECK ADD CONSTRAINT MCA_RESTRICCIONES CHECK (CODMCA > 0 AND ISNULL(CAJMCA,0) > 0 AND " &
                    "ISNULL(CTRMCA,0) > 0 AND ISNULL(ASIMCA,0) > 0 AND " &
                    "ISNULL(ASFMCA,0) > 0 AND ISNULL(USUMCA,'') > '') ",
                    "", False, True)

            End If

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("CAJ") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' USUCAJ is wrapped in ISNULL, so a missing user fails. CODCAJ is compared
                ' directly, as most codes are.
                Sql("IF OBJECT_ID('CAJ_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CAJ DROP CONSTRAINT CAJ_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE CAJ WITH NOCHECK ADD CONSTRAINT CAJ_RESTRICCIONES CHECK (CODCAJ > 0 AND ISNULL(USUCAJ,'') > '')",
                    "", False, True)

            End If

            ' CAP accepts only the 'AL' prefix, not 'TI'. Unlike CAC, it has no agent column test.
            ' Example: DOCCAP 'AL05' passes the prefix test and 'TI05' fails it.
            Sql("IF OBJECT_ID('CAP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CAP DROP CONSTRAINT CAP_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CAP WITH NOCHECK ADD CONSTRAINT CAP_RESTRICCIONES CHECK " &
                "(SUBSTRING(DOCCAP,1,2) IN ('AL') AND TIPCAP > '' " &
                "AND NUMCAP > 0 AND NUMCAP < 9999999 AND PROCAP > 0 AND DIECAP > 0 " &
                "AND FPACAP > 0 AND ESTCAP NOT IN ('', ' ') " &
                ")",
                "", False, True)

            ' CAR has no SUBSTRING prefix test, only DOCCAR > ''. Instead of a number range it
            ' requires CDCCAR and NRCCAR to be positive. That pair, with TIP and DOC, is what
            ' FK_COB_CAR later matches.
            Sql("IF OBJECT_ID('CAR_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CAR DROP CONSTRAINT CAR_RESTRICCIONES",
                "", False, True)

            ' CLICAR <> 0 also allows negative client codes, unlike the > 0 rules elsewhere.
            ' ESTCAR is compared as text, so the collation decides what counts as between 'A' and
            ' 'Z'.
            Sql("ALTER TABLE CAR WITH NOCHECK ADD CONSTRAINT CAR_RESTRICCIONES CHECK " &
                "(DOCCAR > '' AND TIPCAR > '' AND CDCCAR > 0 AND NRCCAR > 0 AND CLICAR <> 0 " &
                "AND FPACAR > 0 AND AGECAR > 0 AND ESTCAR >= 'A' AND ESTCAR <= 'Z' )",
                "", False, True)

            ' CAS needs a non-empty TIPCAS and a positive ASICAS. DAS, DAST and DASC later point
            ' at it through the (ASICAS, TIPCAS) pair.
            Sql("IF OBJECT_ID('CAS_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CAS DROP CONSTRAINT CAS_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CAS WITH NOCHECK ADD CONSTRAINT CAS_RESTRICCIONES CHECK " &
                "(TIPCAS > '' AND ASICAS > 0)",
                "", False, True)

            ' CDCTC also requires a non-empty SER, and its number has the same strict 9999999
            ' upper bound. DDCTC lines are later tied to it through the (NUM, SER, DOC, TIP)
            ' columns.
            Sql("IF OBJECT_ID('CDCTC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CDCTC DROP CONSTRAINT CDCTC_RESTRICCIONES",
                  "", False, True)

            Sql("ALTER TABLE CDCTC WITH NOCHECK ADD CONSTRAINT CDCTC_RESTRICCIONES CHECK " &
                "(DOCCDCTC > '' AND TIPCDCTC > '' AND SERCDCTC > '' AND NUMCDCTC > 0 AND NUMCDCTC < 9999999 " &
                "AND CLICDCTC > 0 AND DIECDCTC > 0 AND FPACDCTC > 0 AND AGECDCTC > 0)",
                "", False, True)

            ' CDPTC has the same shape as CDCTC, with PROCDPTC in place of the client column.
            Sql("IF OBJECT_ID('CDPTC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CDPTC DROP CONSTRAINT CDPTC_RESTRICCIONES",
                  "", False, True)

            Sql("ALTER TABLE CDPTC WITH NOCHECK ADD CONSTRAINT CDPTC_RESTRICCIONES CHECK " &
                "(DOCCDPTC > '' AND TIPCDPTC > '' AND SERCDPTC > '' AND NUMCDPTC > 0 AND NUMCDPTC < 9999999 " &
                "AND PROCDPTC > 0 AND DIECDPTC > 0 AND FPACDPTC > 0 AND AGECDPTC > 0)",
                "", False, True)

            ' CES follows the gated pattern. ARTCES must be non-empty, and FK_CES_ART later also
            ' requires it to exist in ART.
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("CES") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                Sql("IF OBJECT_ID('CES_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CES DROP CONSTRAINT CES_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE CES WITH NOCHECK ADD CONSTRAINT CES_RESTRICCIONES CHECK (ARTCES > '')",
                    "", False, True)
            End If

            ' CESCO has no replacement test and is rebuilt on every run, even when CES is skipped.
            Sql("IF OBJECT_ID('CESCO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CESCO DROP CONSTRAINT CESCO_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CESCO WITH NOCHECK ADD CONSTRAINT CESCO_RESTRICCIONES CHECK (MODCESCO > '')",
                "", False, True)

            ' CFC accepts only the 'FA' prefix. Example: DOCCFC 'FA12' passes and 'AL12' fails.
            Sql("IF OBJECT_ID('CFC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CFC DROP CONSTRAINT CFC_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CFC WITH NOCHECK ADD CONSTRAINT CFC_RESTRICCIONES CHECK " &
                "(SUBSTRING(DOCCFC,1,2) IN ('FA') AND TIPCFC > '' " &
                "AND NUMCFC > 0 AND NUMCFC < 9999999 AND CLICFC > 0 AND DIECFC > 0 " &
                "AND FPACFC > 0 AND AGECFC > 0 AND ESTCFC NOT IN ('', ' ') " &
                ")",
                "", False, True)

            ' CFP has the same shape as CFC, with PROCFP in place of the client column and no
            ' agent test.
            Sql("IF OBJECT_ID('CFP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CFP DROP CONSTRAINT CFP_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CFP WITH NOCHECK ADD CONSTRAINT CFP_RESTRICCIONES CHECK " &
                "(SUBSTRING(DOCCFP,1,2) IN ('FA') AND TIPCFP > '' " &
                "AND NUMCFP > 0 AND NUMCFP < 9999999 AND PROCFP > 0 AND DIECFP > 0 " &
                "AND FPACFP > 0 AND ESTCFP NOT IN ('', ' ') " &
                ")",
                "", False, True)

            ' NUMCHO must be positive. DHO lines refer to it through FK_DHO_CHO, and
            ' DHO_RESTRICCIONES also requires CHODHO > 0.
            Sql("IF OBJECT_ID('CHO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CHO DROP CONSTRAINT CHO_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CHO WITH NOCHECK ADD CONSTRAINT CHO_RESTRICCIONES CHECK (NUMCHO > 0)",
                "", False, True)


            ' This test does not look at Haz_Susti_Tablas. The skip depends only on what
            ' Se_Sustituye_Tabla returns for CLA.
            If Not Se_Sustituye_Tabla("CLA") Then

                ' CODCLA <> 0 accepts negative codes. Only 0 is rejected.
                Sql("IF OBJECT_ID('CLA_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CLA DROP CONSTRAINT CLA_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE CLA WITH NOCHECK ADD CONSTRAINT CLA_RESTRICCIONES CHECK (CODCLA <> 0)",
                    "", False, True)

            End If

            ' CLF requires positive FAMCLF and CLICLF. There is no replacement test, so it is
            ' rebuilt even when CLI or FAM is skipped.
            Sql("IF OBJECT_ID('CLF_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CLF DROP CONSTRAINT CLF_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CLF WITH NOCHECK ADD CONSTRAINT CLF_RESTRICCIONES CHECK (FAMCLF > 0 AND CLICLF > 0)",
                "", False, True)

            ' CLI uses the same ungated test as CLA. The same Se_Sustituye_Tabla("CLI") answer
            ' decides the whole client foreign key block further down.
            If Not Se_Sustituye_Tabla("CLI") Then

                Sql("IF OBJECT_ID('CLI_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CLI DROP CONSTRAINT CLI_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE CLI WITH NOCHECK ADD CONSTRAINT CLI_RESTRICCIONES CHECK (CODCLI > 0)",
                    "", False, True)
            End If

            ' CLN needs a non-empty ARTCLN text code and a positive CLICLN. Both checks are
            ' skipped together when CLN is being replaced.
            If Not Se_Sustituye_Tabla("CLN") Then

                Sql("IF OBJECT_ID('CLN_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CLN DROP CONSTRAINT CLN_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE CLN WITH NOCHECK ADD CONSTRAINT CLN_RESTRICCIONES CHECK (ARTCLN > '' AND CLICLN > 0)",
                    "", False, True)
            End If

            ' CLP requires positive CLICLP and CODCLP. It is skipped only when Se_Sustituye_Tabla
            ' reports CLP.
            If Not Se_Sustituye_Tabla("CLP") Then

                Sql("IF OBJECT_ID('CLP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CLP DROP CONSTRAINT CLP_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE CLP WITH NOCHECK ADD CONSTRAINT CLP_RESTRICCIONES " &
                    "CHECK (CLICLP > 0 AND CODCLP > 0)",
                    "", False, True)
            End If

            ' CODCLR is text. An empty or all-space code fails.
            Sql("IF OBJECT_ID('CLR_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CLR DROP CONSTRAINT CLR_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CLR WITH NOCHECK ADD CONSTRAINT CLR_RESTRICCIONES CHECK (CODCLR > '')",
                "", False, True)

            ' CMO has no prefix test, only non-empty DOC and TIP and the strict 9999999 bound. DMO
            ' lines point at it through FK_DMO_CMO.
            Sql("IF OBJECT_ID('CMO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CMO DROP CONSTRAINT CMO_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CMO WITH NOCHECK ADD CONSTRAINT CMO_RESTRICCIONES CHECK " &
                "(DOCCMO > '' AND TIPCMO > '' " &
                "AND NUMCMO > 0 AND NUMCMO < 9999999)",
                "", False, True)

            ' CMX requires positive CLICMX and MONCMX and a non-empty ARTCMX. A NULL in any of
            ' them passes.
            Sql("IF OBJECT_ID('CMX_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CMX DROP CONSTRAINT CMX_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CMX WITH NOCHECK ADD CONSTRAINT CMX_RESTRICCIONES CHECK " &
                "(CLICMX > 0 AND MONCMX > 0 AND ARTCMX > '')",
                "", False, True)

            ' This COB check is unconditional. The COB to CAR key on (CDC, NRC, TIP, DOC) is added
            ' only when PORTA is 'S'.
            Sql("IF OBJECT_ID('COB_RESTRICCIONES','C') IS NOT NULL ALTER TABLE COB DROP CONSTRAINT COB_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE COB WITH NOCHECK ADD CONSTRAINT COB_RESTRICCIONES CHECK " &
                "(DOCCOB > '' AND TIPCOB > '' AND CDCCOB > 0 AND NRCCOB > 0 AND ORDCOB > 0 AND CLICOB > 0)",
                "", False, True)

            ' CPC accepts both 'PE' and 'TI' prefixes, so a 'TI' document number can appear in CPC
            ' as well as CAC.
            Sql("IF OBJECT_ID('CPC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CPC DROP CONSTRAINT CPC_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CPC WITH NOCHECK ADD CONSTRAINT CPC_RESTRICCIONES CHECK " &
                "(SUBSTRING(DOCCPC,1,2) IN ('PE','TI') AND TIPCPC > '' " &
                "AND NUMCPC > 0 AND NUMCPC < 9999999 AND CLICPC > 0 AND DIECPC > 0 " &
                "AND FPACPC > 0 AND AGECPC > 0 AND ESTCPC NOT IN ('', ' ') " &
                ")",
                "", False, True)

            ' CODCPO is a text code. An empty or all-space value fails.
            Sql("IF OBJECT_ID('CPO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CPO DROP CONSTRAINT CPO_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CPO WITH NOCHECK ADD CONSTRAINT CPO_RESTRICCIONES CHECK (CODCPO > '')",
                "", False, True)


            ' CPP takes only 'PE', without the 'TI' alternative that CPC allows.
            Sql("IF OBJECT_ID('CPP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CPP DROP CONSTRAINT CPP_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CPP WITH NOCHECK ADD CONSTRAINT CPP_RESTRICCIONES CHECK " &
                "(SUBSTRING(DOCCPP,1,2) IN ('PE') AND TIPCPP > '' " &
                "AND NUMCPP > 0 AND NUMCPP < 9999999 AND PROCPP > 0 AND DIECPP > 0 " &
                "AND FPACPP > 0 AND ESTCPP NOT IN ('', ' ') " &
                ")",
                "", False, True)

            ' PROCPR <> 0 accepts negative supplier codes, the same form used for CODPRO on PRO.
            Sql("IF OBJECT_ID('CPR_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CPR DROP CONSTRAINT CPR_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CPR WITH NOCHECK ADD CONSTRAINT CPR_RESTRICCIONES CHECK " &
                "(DOCCPR > '' AND TIPCPR > '' AND CDPCPR > 0 AND NRCCPR > 0 AND PROCPR <> 0 AND FPACPR > 0)",
                "", False, True)

            ' CLVCPT must be positive. This check is rebuilt on every run.
            Sql("IF OBJECT_ID('CPT_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CPT DROP CONSTRAINT CPT_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CPT WITH NOCHECK ADD CONSTRAINT CPT_RESTRICCIONES CHECK " &
                "(CLVCPT > 0)",
                "", False, True)


            ' CRC and CRP both take the 'PR' prefix. SERCRC and SERCRP near the end enforce the
            ' same prefix on series codes.
            Sql("IF OBJECT_ID('CRC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CRC DROP CONSTRAINT CRC_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CRC WITH NOCHECK ADD CONSTRAINT CRC_RESTRICCIONES CHECK " &
                "(SUBSTRING(DOCCRC,1,2) IN ('PR') AND TIPCRC > '' " &
                "AND NUMCRC > 0 AND NUMCRC < 9999999 AND CLICRC > 0 AND DIECRC > 0 " &
                "AND FPACRC > 0 AND AGECRC > 0 AND ESTCRC NOT IN ('', ' ') " &
                ")",
                "", False, True)

            ' CRE needs a non-empty BDECRE and a positive NRECRE.
            Sql("IF OBJECT_ID('CRE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CRE DROP CONSTRAINT CRE_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CRE WITH NOCHECK ADD CONSTRAINT CRE_RESTRICCIONES CHECK " &
                "(BDECRE > '' AND NRECRE > 0)",
                "", False, True)

            ' CRP has the same shape as CRC, with PROCRP in place of the client and no agent test.
            Sql("IF OBJECT_ID('CRP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CRP DROP CONSTRAINT CRP_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CRP WITH NOCHECK ADD CONSTRAINT CRP_RESTRICCIONES CHECK " &
                "(SUBSTRING(DOCCRP,1,2) IN ('PR') AND TIPCRP > '' " &
                "AND NUMCRP > 0 AND NUMCRP < 9999999 AND PROCRP > 0 AND DIECRP > 0 " &
                "AND FPACRP > 0 AND ESTCRP NOT IN ('', ' ') " &
                ")",
                "", False, True)


            ' CRR requires positive NUMCRR and PROCRR.
            Sql("IF OBJECT_ID('CRR_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CRR DROP CONSTRAINT CRR_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE CRR WITH NOCHECK ADD CONSTRAINT CRR_RESTRICCIONES CHECK " &
                "(NUMCRR > 0 AND PROCRR > 0)",
                "", False, True)

            Sql("IF OBJECT_ID('DFC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DFC DROP CONSTRAINT DFC_RESTRICCIONES",
                "", False, True)

            ' UNI must not be 0 here. The CASE that treats UNI 0 as 1 in the line totals therefore
            ' matters only for rows stored before this rule, because NOCHECK leaves them untested
            ' until they are updated.
            Sql("ALTER TABLE DFC WITH NOCHECK ADD CONSTRAINT DFC_RESTRICCIONES CHECK " &
                "(DOCDFC > '' AND TIPDFC > '' AND CDCDFC > 0 AND CODDFC > '' AND UNIDFC <> 0 AND LINDFC < 9999999)",
                "", False, True)

            ' DFP_RESTRICCIONES sets only an upper bound on the line number. A line of 0 or a
            ' negative line still passes, while UNIDFP must be nonzero.
            Sql("IF OBJECT_ID('DFP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DFP DROP CONSTRAINT DFP_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DFP WITH NOCHECK ADD CONSTRAINT DFP_RESTRICCIONES CHECK " &
                "(DOCDFP > '' AND TIPDFP > '' AND CDPDFP > 0 AND CODDFP > '' AND UNIDFP <> 0 AND LINDFP < 9999999)",
                "", False, True)

            ' CUEDAS is a text account. FK_DAS_MAE later checks it against CLVMAE unless MAE is
            ' being replaced.
            Sql("IF OBJECT_ID('DAS_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DAS DROP CONSTRAINT DAS_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DAS WITH NOCHECK ADD CONSTRAINT DAS_RESTRICCIONES CHECK " &
                "(TIPDAS > '' AND ASIDAS > 0 AND CUEDAS > '')",
                "", False, True)

            ' DDCTC requires a non-empty MODDDCTC. FK_DDCTC_MODE later checks that value against
            ' MODE.
            Sql("IF OBJECT_ID('DDCTC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DDCTC DROP CONSTRAINT DDCTC_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE DDCTC WITH NOCHECK ADD CONSTRAINT DDCTC_RESTRICCIONES CHECK " &
                "(DOCDDCTC > '' AND TIPDDCTC > '' AND SERDDCTC > '' AND NUMDDCTC > 0 AND MODDDCTC > '' " &
                "AND ALMDDCTC > 0)",
                "", False, True)

            ' DDPTC mirrors DDCTC, including the positive ALM test.
            Sql("IF OBJECT_ID('DDPTC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DDPTC DROP CONSTRAINT DDPTC_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE DDPTC WITH NOCHECK ADD CONSTRAINT DDPTC_RESTRICCIONES CHECK " &
                "(DOCDDPTC > '' AND TIPDDPTC > '' AND SERDDPTC > '' AND NUMDDPTC > 0 AND MODDDPTC > '' " &
                "AND ALMDDPTC > 0)",
                "", False, True)

            ' DF1 and DF2 check only identity and code columns. The test for a nonzero quantity or
            ' weight is applied to DF3 and DF5 only.
            Sql("IF OBJECT_ID('DF1_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DF1 DROP CONSTRAINT DF1_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DF1 WITH NOCHECK ADD CONSTRAINT DF1_RESTRICCIONES CHECK " &
                "(DOCDF1 > '' AND TIPDF1 > '' AND CFADF1 > 0 AND CODDF1 > '')",
                "", False, True)

            Sql("IF OBJECT_ID('DF2_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DF2 DROP CONSTRAINT DF2_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE DF2 WITH NOCHECK ADD CONSTRAINT DF2_RESTRICCIONES CHECK " &
                "(DOCDF2 > '' AND TIPDF2 > '' AND CFADF2 > 0 AND CODDF2 > '')",
                "", False, True)

            ' DF3 uses the same quantity or weight rule as DF5. Example: CANDF3 0 with PESDF3 2.4
            ' passes, and both at 0 is rejected.
            Sql("IF OBJECT_ID('DF3_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DF3 DROP CONSTRAINT DF3_RESTRICCIONES",
                "", False, True)


            Sql("ALTER TABLE DF3 WITH NOCHECK ADD CONSTRAINT DF3_RESTRICCIONES CHECK " &
                "(DOCDF3 > '' AND TIPDF3 > '' AND CFADF3 > 0 AND CODDF3 > '' AND (CANDF3 <> 0 OR PESDF3 <> 0))",
                "", False, True)

            Sql("IF OBJECT_ID('DF5_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DF5 DROP CONSTRAINT DF5_RESTRICCIONES",
                 "", False, True)

            ' A line must carry a nonzero quantity or a nonzero weight. Only a line with both at
            ' zero is rejected.
            Sql("ALTER TABLE DF5 WITH NOCHECK ADD CONSTRAINT DF5_RESTRICCIONES CHECK" &
                " (DOCDF5 > '' AND TIPDF5 > '' AND CFADF5 > 0 AND CODDF5 > '' AND (CANDF5 <> 0 OR PESDF5 <> 0))",
                "", False, True)

            ' Unit and weight rule for the client detail tables. The drop always runs first
            ' because both variants below use the same constraint name.
            For Ind = 1 To 4

                ' The Select maps Ind 1 to 4 onto DRC, DPC, DAC and DFC. The loop bounds produce
                ' no other value.
                Select Case Ind
                    Case 1
                        nomtab = "DRC"
                    Case 2
                        nomtab = "DPC"
                    Case 3
                        nomtab = "DAC"
                    Case 4
                        nomtab = "DFC"
                End Select

                ' Example for Ind 2: IF OBJECT_ID('DPC_RESTRICCIONES_UNIDADES_PESO','C') IS NOT
                ' NULL ALTER TABLE DPC DROP CONSTRAINT DPC_RESTRICCIONES_UNIDADES_PESO.
                Sql("IF OBJECT_ID('" & nomtab & "_RESTRICCIONES_UNIDADES_PESO','C') IS NOT NULL ALTER TABLE " &
                    nomtab & " DROP CONSTRAINT " & nomtab & "_RESTRICCIONES_UNIDADES_PESO",
                    "", False, True)

                ' With KOUARTCLI 'S', a unit line must have zero weight and a kilo line must have
                ' zero quantity. Example: KOU 'K', CAN 0, PES 12.5 passes, and the same row with
                ' CAN 3 is rejected.
                If Par("KOUARTCLI") = "S" Then

                    ' A KOU other than 'U' or 'K' makes both branches false, so the row is
                    ' rejected. A NULL KOU passes only when PES or CAN is 0, because then one
                    ' branch is unknown instead of false.
                    Sql("ALTER TABLE " & nomtab & " WITH NOCHECK ADD CONSTRAINT " & nomtab & "_RESTRICCIONES_UNIDADES_PESO CHECK " &
                        " ( (KOU" & nomtab & " = 'U' AND PES" & nomtab & " = 0) OR " &
                        "(KOU" & nomtab & " = 'K' AND CAN" & nomtab & " = 0)) ",
                        "", False, True)

                End If

                ' With KOUARTCLI 'A', a unit line needs a nonzero quantity and a kilo line needs a
                ' nonzero weight. A line with both at zero is also allowed. DPC is left out of
                ' this variant, so it keeps no unit and weight rule. For any other parameter
                ' value, every table in the loop ends with no rule.
                If Par("KOUARTCLI") = "A" And nomtab <> "DPC" Then

                    ' Example: KOU 'U', CAN 4, PES 0 passes. KOU 'U', CAN 0, PES 5 is rejected
                    ' because no branch holds. KOU 'X' with both at zero passes through the third
                    ' branch.
                    Sql("ALTER TABLE " & nomtab & " WITH NOCHECK ADD CONSTRAINT " & nomtab & "_RESTRICCIONES_UNIDADES_PESO CHECK " &
                        " ( (KOU" & nomtab & " = 'U' AND CAN" & nomtab & " <> 0) OR " &
                        "(KOU" & nomtab & " = 'K' AND PES" & nomtab & " <> 0) OR " &
                        "(CAN" & nomtab & " = 0 AND PES" & nomtab & " = 0)) ",
                        "", False, True)

                End If

            Next

            ' The same rule for the supplier detail tables, driven by KOUARTPRO. DMO takes part in
            ' this loop as well.
            For Ind = 1 To 5

                ' The Select maps Ind 1 to 5 onto DRP, DPP, DAP, DFP and DMO.
                Select Case Ind
                    Case 1
                        nomtab = "DRP"
                    Case 2
                        nomtab = "DPP"
                    Case 3
                        nomtab = "DAP"
                    Case 4
                        nomtab = "DFP"
                    Case 5
                        nomtab = "DMO"
                End Select

                ' The drop runs for all five tables, including DMO, before either parameter
                ' variant is considered.
                Sql("IF OBJECT_ID('" & nomtab & "_RESTRICCIONES_UNIDADES_PESO','C') IS NOT NULL ALTER TABLE " &
                    nomtab & " DROP CONSTRAINT " & nomtab & "_RESTRICCIONES_UNIDADES_PESO",
                    "", False, True)

                If Par("KOUARTPRO") = "S" Then

                    ' Example for DMO: KOU 'U', CAN 6, PES 0 passes, and KOU 'U', CAN 6, PES 1 is
                    ' rejected.
                    If nomtab = "DMO" Then

                        Sql("ALTER TABLE " & nomtab & " WITH NOCHECK ADD CONSTRAINT " & nomtab & "_RESTRICCIONES_UNIDADES_PESO CHECK " &
                            " ( (KOU" & nomtab & " = 'U' AND PES" & nomtab & " = 0) OR " &
                            "(KOU" & nomtab & " = 'K' AND CAN" & nomtab & " = 0) ) ",
                             "", False, True)

                    Else

                        ' Apart from DMO, a line with non-empty TEX text is accepted whatever its
                        ' quantities are.
                        Sql("ALTER TABLE " & nomtab & " WITH NOCHECK ADD CONSTRAINT " & nomtab & "_RESTRICCIONES_UNIDADES_PESO CHECK " &
                            " ( (KOU" & nomtab & " = 'U' AND PES" & nomtab & " = 0) OR " &
                            "(KOU" & nomtab & " = 'K' AND CAN" & nomtab & " = 0) OR (ISNULL(TEX" & nomtab & ",'') <> '') ) ",
                             "", False, True)


                    End If

                End If

                ' DPP is left out of the 'A' variant and ends up with no unit and weight rule.
                If Par("KOUARTPRO") = "A" And nomtab <> "DPP" Then

                    ' This is the same three-branch 'A' rule as in the client loop, applied here
                    ' to DRP, DAP, DFP and DMO.
                    Sql("ALTER TABLE " & nomtab & " WITH NOCHECK ADD CONSTRAINT " & nomtab & "_RESTRICCIONES_UNIDADES_PESO CHECK " &
                        " ( (KOU" & nomtab & " = 'U' AND CAN" & nomtab & " <> 0) OR " &
                        "(KOU" & nomtab & " = 'K' AND PES" & nomtab & " <> 0) OR " &
                        "(CAN" & nomtab & " = 0 AND PES" & nomtab & " = 0)) ",
                        "", False, True)

                End If

            Next

            ' When Glo_FrutasVerduras is set, every DAC line must also have KOU set to 'K' or 'U'.
            ' A NULL KOU still gets through, because IN with NULL is unknown.
            If Glo_FrutasVerduras Then

                ' Both branches drop the same DAC_RESTRICCIONES name and differ only in the KOU
                ' list. Switching Glo_FrutasVerduras between runs swaps one form for the other.
                Sql("IF OBJECT_ID('DAC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DAC DROP CONSTRAINT DAC_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE DAC WITH NOCHECK ADD CONSTRAINT DAC_RESTRICCIONES CHECK " &
                    "(DOCDAC > '' AND TIPDAC > '' AND CDCDAC > 0 AND CODDAC > '' AND UNIDAC <> 0 AND KOUDAC IN ('K','U') AND LINDAC < 9999999)",
                    "", False, True)

            Else

                Sql("IF OBJECT_ID('DAC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DAC DROP CONSTRAINT DAC_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE DAC WITH NOCHECK ADD CONSTRAINT DAC_RESTRICCIONES CHECK " &
                    "(DOCDAC > '' AND TIPDAC > '' AND CDCDAC > 0 AND CODDAC > '' AND UNIDAC <> 0 AND LINDAC < 9999999)",
                    "", False, True)

            End If


            Sql("IF OBJECT_ID('DFC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DFC DROP CONSTRAINT DFC_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DFC WITH NOCHECK ADD CONSTRAINT DFC_RESTRICCIONES CHECK " &
                "(DOCDFC > '' AND TIPDFC > '' AND CDCDFC > 0 AND CODDFC > '' AND UNIDFC <> 0 AND LINDFC < 9999999)",
                "", False, True)

            Sql("IF OBJECT_ID('DFP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DFP DROP CONSTRAINT DFP_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DFP WITH NOCHECK ADD CONSTRAINT DFP_RESTRICCIONES CHECK " &
                "(DOCDFP > '' AND TIPDFP > '' AND CDPDFP > 0 AND CODDFP > '' AND UNIDFP <> 0 AND LINDFP < 9999999)",
                "", False, True)

            ' DAP follows the same rule as the other detail tables: identity columns set, a
            ' nonzero UNI and a line number below 9999999.
            Sql("IF OBJECT_ID('DAP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DAP DROP CONSTRAINT DAP_RESTRICCIONES",
                 "", False, True)

            Sql("ALTER TABLE DAP WITH NOCHECK ADD CONSTRAINT DAP_RESTRICCIONES CHECK " &
                "(DOCDAP > '' AND TIPDAP > '' AND CDPDAP > 0 AND CODDAP > '' AND UNIDAP <> 0 AND LINDAP < 9999999)",
                "", False, True)


            ' The same nine-step walk over the sales and purchasing detail tables, for the box
            ' constraints.
            For Ind = 1 To 9
                Select Case Ind
                    Case 1
                        nomtab = "DRC"
                    Case 2
                        nomtab = "DPC"
                    Case 3
                        nomtab = "DAC"
                    Case 4
                        nomtab = "DFC"
                    Case 5
                        nomtab = "DRP"
                    Case 6
                        nomtab = "DPP"
                    Case 7
                        nomtab = "DAP"
                    Case 8
                        nomtab = "DFP"
                    Case 9
                        nomtab = "DFP"
                End Select

                ' Example for Ind 5: the drop removes DRP_RESTRICCIONES_CAJAS. The rule added
                ' below works on absolute values, so signs are ignored. CAJ -2 with CAN 24 and
                ' UNICAJ 12 gives ABS(2 - 2) = 0 and passes, and so does CAN -24.
                Sql("IF OBJECT_ID('" & nomtab & "_RESTRICCIONES_CAJAS','C') IS NOT NULL ALTER TABLE " &
                    nomtab & " DROP CONSTRAINT " & nomtab & "_RESTRICCIONES_CAJAS",
                    "", False, True)

                ' Companies in the first list get the box rule unless they also appear in the
                ' second list. The drop above runs for every table and every company, so any
                ' company that does not qualify loses the constraint.
                If (Empresa("NORBEFEN") Or Empresa("DALLETRO") Or Empresa("TELLAZA") Or Empresa("BELVIMEX") Or Empresa("DRARETO") Or
                    Empresa("DATOS7") Or Empresa("DATOS10") Or Empresa("SOFYSQL") Or Empresa("FALLA") Or Empresa("ALROTEC") Or
                    Empresa("ABEL")) AndAlso Not (Empresa("FLOR") Or Empresa("CENEFAS") Or Empresa("SELDEBEX") Or Empresa("GALLATIA") Or
                                              Empresa("BOREAS") Or Empresa("MELLENIA") Or Empresa("LORDATEC") Or Empresa("CELDA") Or
                                              Empresa("BRASADEX") Or Empresa("CCH0") Or Empresa("DALTATIA")) Then


                    ' Box count must match quantity within one box: |ABS(CAJ) - ABS(CAN / UNICAJ)|
                    ' < 1. A NULL CAJ counts as 0, and a UNICAJ of 0 is replaced by 1 so the
                    ' division never fails. Example: CAN 24 and UNICAJ 12 give 2, so CAJ 2 passes
                    ' and CAJ 3 is off by exactly 1 and is rejected.
                    Sql("ALTER TABLE " & nomtab & " WITH NOCHECK ADD CONSTRAINT " & nomtab & "_RESTRICCIONES_CAJAS CHECK " &
                        "( ABS ( ABS(ISNULL(CAJ" & nomtab & ",0)) - ABS(CAN" & nomtab & "/" &
                         "CASE WHEN UNICAJ" & nomtab & " = 0 THEN 1 ELSE UNICAJ" & nomtab & " END) ) < 1 )",
                            "", False, True)

                End If

            Next

            ' DHO requires CHODHO > 0. Together with FK_DHO_CHO, each line must point at a
            ' positive, existing CHO number.
            Sql("IF OBJECT_ID('DHO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DHO DROP CONSTRAINT DHO_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DHO WITH NOCHECK ADD CONSTRAINT DHO_RESTRICCIONES CHECK (CHODHO > 0)",
                "", False, True)

            ' ESTCINCAJ must be one of four letters. Whether lower-case letters match depends on
            ' the column collation, and a NULL in any of these columns gives unknown and passes.
            Sql("IF OBJECT_ID('CINCAJ_RESTRICCIONES','C') IS NOT NULL ALTER TABLE CINCAJ DROP CONSTRAINT CINCAJ_RESTRICCIONES",
                "", False, True)

            ' These ranges are text comparisons, so a value such as '25' also falls between '2'
            ' and '9'.
            Sql("ALTER TABLE CINCAJ WITH NOCHECK ADD CONSTRAINT CINCAJ_RESTRICCIONES CHECK " &
                "(PEDCINCAJ > 0 AND CODCINCAJ >= '2' AND CODCINCAJ <= '9' AND " &
                "ESTCINCAJ IN ('P','R','C','X')  AND ENTCINCAJ >= '0' AND ENTCINCAJ <= '9')",
                "", False, True)

            ' DIE uses the ungated test. It requires positive CLIDIE and CODDIE, the pair that the
            ' client header address keys reference.
            If Not Se_Sustituye_Tabla("DIE") Then

                Sql("IF OBJECT_ID('DIE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DIE DROP CONSTRAINT DIE_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE DIE WITH NOCHECK ADD CONSTRAINT DIE_RESTRICCIONES CHECK (CLIDIE > 0 AND CODDIE > 0)",
                    "", False, True)

            End If

            ' DIP follows the gated pattern. The same DIP gate later decides the supplier header
            ' address keys.
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("DIP") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                Sql("IF OBJECT_ID('DIP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DIP DROP CONSTRAINT DIP_RESTRICCIONES",
                    "", False, True)

                ' PRODIP <> 0 accepts negative supplier codes, matching CODPRO <> 0.
                Sql("ALTER TABLE DIP WITH NOCHECK ADD CONSTRAINT DIP_RESTRICCIONES CHECK (PRODIP <> 0 AND CODDIP > 0)",
                    "", False, True)
            End If


            ' The DMO drop runs before the ALMACENALFA branch, so changing that setting between
            ' runs replaces one variant with the other.
            Sql("IF OBJECT_ID('DMO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT DMO_RESTRICCIONES",
                "", False, True)

            ' Uses the same ALMACENALFA switch as ALM, so the AOR and ADE warehouse columns are
            ' compared as text or as numbers to match the ALM code type.
            If InStr(Accesos_Varios, "ALMACENALFA=1") > 0 Then

                ' Text warehouses: AORDMO and ADEDMO must both be non-empty. Example: AORDMO 'A1'
                ' with ADEDMO '' is rejected.
                Sql("ALTER TABLE DMO WITH NOCHECK ADD CONSTRAINT DMO_RESTRICCIONES CHECK " &
                    "(DOCDMO > '' AND TIPDMO > '' " &
                    "AND NUMDMO > 0 AND CODDMO > '' AND AORDMO <> '' AND ADEDMO <> '' )",
                    "", False, True)

            Else

                ' Numeric warehouses: both must be nonzero, so negative values pass here, unlike
                ' CODALM > 0 on ALM.
                Sql("ALTER TABLE DMO WITH NOCHECK ADD CONSTRAINT DMO_RESTRICCIONES CHECK " &
                    "(DOCDMO > '' AND TIPDMO > '' " &
                    "AND NUMDMO > 0 AND CODDMO > '' AND AORDMO <> 0 AND ADEDMO <> 0 )",
                    "", False, True)

            End If

            ' DPC_RESTRICCIONES follows the common detail rule. The DPC unit and weight rule and
            ' its line total rule are separate constraints.
            Sql("IF OBJECT_ID('DPC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DPC DROP CONSTRAINT DPC_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DPC WITH NOCHECK ADD CONSTRAINT DPC_RESTRICCIONES CHECK " &
                "(DOCDPC > '' AND TIPDPC > '' AND CDCDPC > 0 AND CODDPC > '' AND UNIDPC <> 0 AND LINDPC < 9999999)",
                "", False, True)

            ' Every TOTLINEA constraint is dropped unconditionally, so turning RESTOTLIN off
            ' removes the line total rules on the next run.
            Sql("IF OBJECT_ID('DRC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DRC DROP CONSTRAINT DRC_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DPC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DPC DROP CONSTRAINT DPC_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DAC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DAC DROP CONSTRAINT DAC_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DFC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DFC DROP CONSTRAINT DFC_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DRP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DRP DROP CONSTRAINT DRP_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DPP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DPP DROP CONSTRAINT DPP_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DAP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DAP DROP CONSTRAINT DAP_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DFP_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DFP DROP CONSTRAINT DFP_RESTRICCIONES_TOTLINEA",
                "", False, True)

            ' DDCTC and DDPTC lose any TOTLINEA constraint here. No branch below creates one for
            ' them.
            Sql("IF OBJECT_ID('DDCTC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DDCTC DROP CONSTRAINT DDCTC_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DDPTC_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DDPTC DROP CONSTRAINT DDPTC_RESTRICCIONES_TOTLINEA",
                "", False, True)

            Sql("IF OBJECT_ID('DMO_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT DMO_RESTRICCIONES_TOTLINEA",
                "", False, True)

            ' Every TOTLINEA constraint was dropped just above, so when RESTOTLIN is not 'S' no
            ' line total rule is left on any table.
            If Par("RESTOTLIN") = "S" Then

                ' The allowed gap between the stored total and the recomputed one depends on
                ' Par("DEC"): 0.5 when it is 4 or more, 0.05 otherwise. The value is inserted into
                ' the SQL text as a literal, so it must stay a plain number written with a decimal
                ' point.
                If CShort(Valor(Par("DEC"))) >= 4 Then

                    ' Example: a Par("DEC") of '4' or '6' gives 0.5, and '2' gives 0.05. The text
                    ' goes through Valor and CShort before the comparison.
                    sentencia = "0.5"

                Else

                    sentencia = "0.05"

                End If

                ' Line total rule for client detail table DRC, with the same shape for DPC, DAC,
                ' DFC and the purchasing tables below. For a unit line, the expected total is CAN
                ' × (UNI, or 1 when UNI is 0) × PRE × (1-DT1/100) × (1-DT2/100) × (1-DT3/100) +
                ' CAN × TASA. For a kilo line, PES takes the place of CAN × UNI. Dividing by 100.0
                ' rather than 100 forces decimal division, so whole-number discount columns are
                ' not cut down to 0. Example: CAN 10, UNI 0, PRE 2.50, DT1 10, DT2 and DT3 0, TASA
                ' 0.10 gives 10 × 1 × 2.50 × 0.9 + 1.00 = 23.50. TOT 23.52 passes with a tolerance
                ' of 0.05, and TOT 23.60 is rejected.
                Sql("ALTER TABLE DRC WITH NOCHECK ADD CONSTRAINT DRC_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDRC,'U') IN ('U',' ') AND ABS(TOTDRC - " &
                    "((CANDRC * CASE UNIDRC WHEN 0 THEN 1.0 ELSE UNIDRC END * PREDRC * (1-DT1DRC/100.0) * (1-DT2DRC/100.0) * (1-DT3DRC/100.0)) + " &
                    "(CANDRC * ISNULL(TASADRC,0)))) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDRC,'U') = 'K' AND ABS(TOTDRC - " &
                    "((PESDRC * PREDRC * (1-DT1DRC/100.0) * (1-DT2DRC/100.0) * (1-DT3DRC/100.0)) + " &
                    "(PESDRC * ISNULL(TASADRC,0)))) < " & sentencia & "))",
                    "", False, True)

                ' A KOU other than 'U', ' ' or 'K' matches neither branch and is rejected. A NULL
                ' KOU is treated as 'U' through ISNULL.
                Sql("ALTER TABLE DPC WITH NOCHECK ADD CONSTRAINT DPC_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDPC,'U') IN ('U',' ') AND ABS(TOTDPC - " &
                    "((CANDPC * CASE UNIDPC WHEN 0 THEN 1.0 ELSE UNIDPC END * PREDPC * (1-DT1DPC/100.0) * (1-DT2DPC/100.0) * (1-DT3DPC/100.0)) + " &
                    "(CANDPC * ISNULL(TASADPC,0)))) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDPC,'U') = 'K' AND ABS(TOTDPC - " &
                    "((PESDPC * PREDPC * (1-DT1DPC/100.0) * (1-DT2DPC/100.0) * (1-DT3DPC/100.0)) + " &
                    "(PESDPC * ISNULL(TASADPC,0)))) < " & sentencia & "))",
                    "", False, True)

                ' CAN, PRE, PES and the three discounts are not wrapped in ISNULL. If one used by
                ' the matching branch is NULL, that branch is unknown, the other branch is false,
                ' and the row passes.
                Sql("ALTER TABLE DAC WITH NOCHECK ADD CONSTRAINT DAC_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDAC,'U') IN ('U',' ') AND ABS(TOTDAC - " &
                    "((CANDAC * CASE UNIDAC WHEN 0 THEN 1.0 ELSE UNIDAC END * PREDAC * (1-DT1DAC/100.0) * (1-DT2DAC/100.0) * (1-DT3DAC/100.0)) + " &
                    "(CANDAC * ISNULL(TASADAC,0)))) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDAC,'U') = 'K' AND ABS(TOTDAC - " &
                    "((PESDAC * PREDAC * (1-DT1DAC/100.0) * (1-DT2DAC/100.0) * (1-DT3DAC/100.0)) + " &
                    "(PESDAC * ISNULL(TASADAC,0)))) < " & sentencia & "))",
                    "", False, True)

                ' Kilo example: KOU 'K', PES 12.5, PRE 2, no discounts and TASA 0 give 25. TOT
                ' 25.03 passes with a tolerance of 0.05, and TOT 25.06 is rejected.
                Sql("ALTER TABLE DFC WITH NOCHECK ADD CONSTRAINT DFC_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDFC,'U') IN ('U',' ') AND ABS(TOTDFC - " &
                    "((CANDFC * CASE UNIDFC WHEN 0 THEN 1.0 ELSE UNIDFC END * PREDFC * (1-DT1DFC/100.0) * (1-DT2DFC/100.0) * (1-DT3DFC/100.0)) + " &
                    "(CANDFC * ISNULL(TASADFC,0)))) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDFC,'U') = 'K' AND ABS(TOTDFC - " &
                    "((PESDFC * PREDFC * (1-DT1DFC/100.0) * (1-DT2DFC/100.0) * (1-DT3DFC/100.0)) + " &
                    "(PESDFC * ISNULL(TASADFC,0)))) < " & sentencia & "))",
                    "", False, True)

                ' The purchasing tables use the identical formula and the same tolerance. Only the
                ' column suffix changes.
                Sql("ALTER TABLE DRP WITH NOCHECK ADD CONSTRAINT DRP_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDRP,'U') IN ('U',' ') AND ABS(TOTDRP - " &
                    "((CANDRP * CASE UNIDRP WHEN 0 THEN 1.0 ELSE UNIDRP END * PREDRP * (1-DT1DRP/100.0) * (1-DT2DRP/100.0) * (1-DT3DRP/100.0)) + " &
                    "(CANDRP * ISNULL(TASADRP,0)))) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDRP,'U') = 'K' AND ABS(TOTDRP - " &
                    "((PESDRP * PREDRP * (1-DT1DRP/100.0) * (1-DT2DRP/100.0) * (1-DT3DRP/100.0)) + " &
                    "(PESDRP * ISNULL(TASADRP,0)))) < " & sentencia & "))",
                    "", False, True)

                Sql("ALTER TABLE DPP WITH NOCHECK ADD CONSTRAINT DPP_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDPP,'U') IN ('U',' ') AND ABS(TOTDPP - " &
                    "((CANDPP * CASE UNIDPP WHEN 0 THEN 1.0 ELSE UNIDPP END * PREDPP * (1-DT1DPP/100.0) * (1-DT2DPP/100.0) * (1-DT3DPP/100.0)) + " &
                    "(CANDPP * ISNULL(TASADPP,0)))) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDPP,'U') = 'K' AND ABS(TOTDPP - " &
                    "((PESDPP * PREDPP * (1-DT1DPP/100.0) * (1-DT2DPP/100.0) * (1-DT3DPP/100.0)) + " &
                    "(PESDPP * ISNULL(TASADPP,0)))) < " & sentencia & "))",
                    "", False, True)

                Sql("ALTER TABLE DAP WITH NOCHECK ADD CONSTRAINT DAP_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDAP,'U') IN ('U',' ') AND ABS(TOTDAP - " &
                    "((CANDAP * CASE UNIDAP WHEN 0 THEN 1.0 ELSE UNIDAP END * PREDAP * (1-DT1DAP/100.0) * (1-DT2DAP/100.0) * (1-DT3DAP/100.0)) + " &
                    "(CANDAP * ISNULL(TASADAP,0)))) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDAP,'U') = 'K' AND ABS(TOTDAP - " &
                    "((PESDAP * PREDAP * (1-DT1DAP/100.0) * (1-DT2DAP/100.0) * (1-DT3DAP/100.0)) + " &
                    "(PESDAP * ISNULL(TASADAP,0)))) < " & sentencia & "))",
                    "", False, True)

                Sql("ALTER TABLE DFP WITH NOCHECK ADD CONSTRAINT DFP_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDFP,'U') IN ('U',' ') AND ABS(TOTDFP - " &
                    "((CANDFP * CASE UNIDFP WHEN 0 THEN 1.0 ELSE UNIDFP END * PREDFP * (1-DT1DFP/100.0) * (1-DT2DFP/100.0) * (1-DT3DFP/100.0)) + " &
                    "(CANDFP * ISNULL(TASADFP,0)))) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDFP,'U') = 'K' AND ABS(TOTDFP - " &
                    "((PESDFP * PREDFP * (1-DT1DFP/100.0) * (1-DT2DFP/100.0) * (1-DT3DFP/100.0)) + " &
                    "(PESDFP * ISNULL(TASADFP,0)))) < " & sentencia & "))",
                    "", False, True)

                ' In the DMO rule below, a NULL UPC, CAN or PES makes the matching branch unknown,
                ' so the row passes, as it does in the other totals.
                Sql("IF OBJECT_ID('DMO_RESTRICCIONES_TOTLINEA','C') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT DMO_RESTRICCIONES_TOTLINEA",
                    "", False, True)
                ' DMO lines have no discounts and no rate. The expected total is just CAN × UPC
                ' for unit lines, or PES × UPC for kilo lines. Example: PES 12.5 and UPC 2 expect
                ' 25.
                Sql("ALTER TABLE DMO WITH NOCHECK ADD CONSTRAINT DMO_RESTRICCIONES_TOTLINEA CHECK " &
                    "((ISNULL(KOUDMO,'U') IN ('U',' ') AND ABS(TOTDMO - " &
                    "(CANDMO * UPCDMO)) < " & sentencia & ")  " &
                    "OR " &
                    "(ISNULL(KOUDMO,'U') = 'K' AND ABS(TOTDMO - " &
                    "(PESDMO * UPCDMO)) < " & sentencia & "))",
                    "", False, True)

            End If

            ' DPP follows the common detail rule. Its unit and weight rule is left off when
            ' KOUARTPRO is 'A'.
            Sql("IF OBJECT_ID('DPP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DPP DROP CONSTRAINT DPP_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DPP WITH NOCHECK ADD CONSTRAINT DPP_RESTRICCIONES CHECK " &
                "(DOCDPP > '' AND TIPDPP > '' AND CDPDPP > 0 AND CODDPP > '' AND UNIDPP <> 0 AND LINDPP < 9999999)",
                "", False, True)

            ' DRC and DRP below finish the common detail rules for the remaining sales and
            ' purchasing tables.
            Sql("IF OBJECT_ID('DRC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DRC DROP CONSTRAINT DRC_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DRC WITH NOCHECK ADD CONSTRAINT DRC_RESTRICCIONES CHECK " &
                "(DOCDRC > '' AND TIPDRC > '' AND CDCDRC > 0 AND CODDRC > '' AND UNIDRC <> 0 AND LINDRC < 9999999)",
                "", False, True)

            Sql("IF OBJECT_ID('DRP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE DRP DROP CONSTRAINT DRP_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE DRP WITH NOCHECK ADD CONSTRAINT DRP_RESTRICCIONES CHECK " &
                "(DOCDRP > '' AND TIPDRP > '' AND CDPDRP > 0 AND CODDRP > '' AND UNIDRP <> 0 AND LINDRP < 9999999)",
                "", False, True)

            ' FAM follows the gated pattern. FAM being replaced also suppresses FK_ART_FAM below.
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("FAM") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                Sql("IF OBJECT_ID('FAM_RESTRICCIONES','C') IS NOT NULL ALTER TABLE FAM DROP CONSTRAINT FAM_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE FAM WITH NOCHECK ADD CONSTRAINT FAM_RESTRICCIONES CHECK (CODFAM > 0)",
                    "", False, True)

            End If

            ' FPA uses the ungated form. A replaced FPA skips its check whether or not
            ' Haz_Susti_Tablas is set.
            If Not Se_Sustituye_Tabla("FPA") Then

                Sql("IF OBJECT_ID('FPA_RESTRICCIONES','C') IS NOT NULL ALTER TABLE FPA DROP CONSTRAINT FPA_RESTRICCIONES",
                    "", False, True)

                ' ESTFPA must fall between 'A' and 'Y' in text order, so 'Z' is not accepted.
                Sql("ALTER TABLE FPA WITH NOCHECK ADD CONSTRAINT FPA_RESTRICCIONES " &
                    "CHECK (CODFPA > 0 AND ESTFPA >= 'A' AND ESTFPA <= 'Y')",
                    "", False, True)

            End If

            ' CLVMAE must be non-empty. The same ungated MAE test also governs every account key
            ' to MAE further down.
            If Not Se_Sustituye_Tabla("MAE") Then

                Sql("IF OBJECT_ID('MAE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE MAE DROP CONSTRAINT MAE_RESTRICCIONES",
                    "", False, True)

                Sql("ALTER TABLE MAE WITH NOCHECK ADD CONSTRAINT MAE_RESTRICCIONES CHECK (CLVMAE > '')",
                    "", False, True)

            End If

            ' CODOPE must be positive. FK_CHO_OPE below points CHO at this column.
            Sql("IF OBJECT_ID('OPE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE OPE DROP CONSTRAINT OPE_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE OPE WITH NOCHECK ADD CONSTRAINT OPE_RESTRICCIONES CHECK (CODOPE > 0)",
                "", False, True)

            ' PAG needs non-empty DOC and TIP and positive CDP, NRC and ORD values.
            Sql("IF OBJECT_ID('PAG_RESTRICCIONES','C') IS NOT NULL ALTER TABLE PAG DROP CONSTRAINT PAG_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE PAG WITH NOCHECK ADD CONSTRAINT PAG_RESTRICCIONES CHECK " &
                "(DOCPAG > '' AND TIPPAG > '' AND CDPPAG > 0 AND NRCPAG > 0 AND ORDPAG > 0)",
                "", False, True)

            Sql("IF OBJECT_ID('PRA_RESTRICCIONES','C') IS NOT NULL ALTER TABLE PRA DROP CONSTRAINT PRA_RESTRICCIONES",
                "", False, True)


            Sql("ALTER TABLE PRA WITH NOCHECK ADD CONSTRAINT PRA_RESTRICCIONES " &
                "CHECK (CODPRA > 0)",
                "", False, True)

            ' CUEPRE is a text account and ANOPRE is numeric. Both must be set.
            Sql("IF OBJECT_ID('PRE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE PRE DROP CONSTRAINT PRE_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE PRE WITH NOCHECK ADD CONSTRAINT PRE_RESTRICCIONES " &
                "CHECK (CUEPRE > '' AND ANOPRE > 0)",
                "", False, True)


            ' PRF requires positive PROPRF and FAMPRF. It has no replacement test.
            Sql("IF OBJECT_ID('PRF_RESTRICCIONES','C') IS NOT NULL ALTER TABLE PRF DROP CONSTRAINT PRF_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE PRF WITH NOCHECK ADD CONSTRAINT PRF_RESTRICCIONES " &
                "CHECK (PROPRF > 0 AND FAMPRF > 0)",
                "", False, True)


            ' PRM follows the gated pattern. Its check is left as it was when PRM is being
            ' replaced.
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("PRM") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then


                Sql("IF OBJECT_ID('PRM_RESTRICCIONES','C') IS NOT NULL ALTER TABLE PRM DROP CONSTRAINT PRM_RESTRICCIONES",
                    "", False, True)

                ' PROPRM <> 0 accepts negative supplier codes. ARTPRM must be non-empty.
                Sql("ALTER TABLE PRM WITH NOCHECK ADD CONSTRAINT PRM_RESTRICCIONES " &
                    "CHECK (PROPRM <> 0 AND ARTPRM > '')",
                     "", False, True)

            End If

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("PRO") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                Sql("IF OBJECT_ID('PRO_RESTRICCIONES','C') IS NOT NULL ALTER TABLE PRO DROP CONSTRAINT PRO_RESTRICCIONES",
                    "", False, True)

                ' CODPRO <> 0 rejects only 0. PRODIP, PROPRM and PROCPR use the same <> 0 form, so
                ' their negative supplier codes are accepted too.
                Sql("ALTER TABLE PRO WITH NOCHECK ADD CONSTRAINT PRO_RESTRICCIONES CHECK (CODPRO <> 0)",
                    "", False, True)
            End If

            GuardaFic = True
            If Haz_Susti_Tablas Then
                ' Either table being replaced is enough to skip the key.
                If Se_Sustituye_Tabla("ART") Or Se_Sustituye_Tabla("FAM") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then
                ' This key is created only while neither ART nor FAM is being replaced, because it
                ' ties both tables together.
                Sql("IF OBJECT_ID('FK_ART_FAM','F') IS NULL ALTER TABLE ART WITH NOCHECK ADD CONSTRAINT FK_ART_FAM FOREIGN KEY (FAMART) " &
                         "REFERENCES FAM (CODFAM)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                         "", False, True)

            End If

            ' Unconditional keys are added only when missing. With NO ACTION, deleting or
            ' renumbering a referenced row fails while child rows still point at it.
            Sql("IF OBJECT_ID('FK_CHO_OPE','F') IS NULL ALTER TABLE CHO WITH NOCHECK ADD CONSTRAINT FK_CHO_OPE FOREIGN KEY (OPECHO) " &
                      "REFERENCES OPE (CODOPE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

            ' The whole client block, including the AGE, FPA and ART keys nested in it, is skipped
            ' when CLI is being replaced. With NO ACTION, a CLI row cannot be deleted while any of
            ' these tables still refers to it.
            If Not Se_Sustituye_Tabla("CLI") Then

                ' Foreign key names are looked up with OBJECT_ID type 'F'. Any foreign key named
                ' FK_AGV_CLI in the schema, on whatever table, makes this step do nothing.
                Sql("IF OBJECT_ID('FK_AGV_CLI','F') IS NULL ALTER TABLE AGV WITH NOCHECK ADD CONSTRAINT FK_AGV_CLI FOREIGN KEY (CLIAGV) " &
                          "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                          "", False, True)

                Sql("IF OBJECT_ID('FK_TLV_CLI','F') IS NULL ALTER TABLE TLV WITH NOCHECK ADD CONSTRAINT FK_TLV_CLI FOREIGN KEY (CLITLV) " &
                           "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                           "", False, True)

                Sql("IF OBJECT_ID('FK_HTLV_CLI','F') IS NULL ALTER TABLE HTLV WITH NOCHECK ADD CONSTRAINT FK_HTLV_CLI FOREIGN KEY (CLIHTLV) " &
                           "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                           "", False, True)

                ' FK_HCLI_CLI is removed and is not created anywhere in this routine.
                Sql("IF OBJECT_ID('FK_HCLI_CLI','F') IS NOT NULL ALTER TABLE HCLI DROP CONSTRAINT FK_HCLI_CLI ",
                     "", False, True)

                ' ART is tested here without Haz_Susti_Tablas, unlike the ART gates elsewhere.
                If Not Se_Sustituye_Tabla("ART") Then

                    Sql("IF OBJECT_ID('FK_HART_ART','F') IS NULL ALTER TABLE HART WITH NOCHECK ADD CONSTRAINT FK_HART_ART FOREIGN KEY (ARTHART) " &
                             "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                            "", False, True)

                End If

                ' FK_CLI_DIE is removed and is not created anywhere in this routine. Client
                ' addresses are instead checked from the document headers to DIE.
                Sql("IF OBJECT_ID('FK_CLI_DIE','F') IS NOT NULL ALTER TABLE CLI DROP CONSTRAINT FK_CLI_DIE ",
                    "", False, True)

                ' The CLI to AGE key is not gated on AGE here, while the header AGE keys further
                ' down are.
                Sql("IF OBJECT_ID('FK_CLI_AGE','F') IS NULL ALTER TABLE CLI WITH NOCHECK ADD CONSTRAINT FK_CLI_AGE FOREIGN KEY (AGECLI) " &
                    "REFERENCES AGE (CODAGE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)

                ' Inside this block CLI is not being replaced, so the test keeps FK_CLI_FPA only
                ' while FPA is not being replaced.
                If Not (Se_Sustituye_Tabla("FPA") And Not Se_Sustituye_Tabla("CLI")) Then


                    Sql("IF OBJECT_ID('FK_CLI_FPA','F') IS NULL ALTER TABLE CLI WITH NOCHECK ADD CONSTRAINT FK_CLI_FPA FOREIGN KEY (FPACLI) " &
                        "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)
                End If


                ' Each client header table gets its own key to CLI on its client column. Example:
                ' a CRC row with CLICRC 42 needs a CLI row with CODCLI 42.
                Sql("IF OBJECT_ID('FK_CRC_CLI','F') IS NULL ALTER TABLE CRC WITH NOCHECK ADD CONSTRAINT FK_CRC_CLI FOREIGN KEY (CLICRC) " &
                     "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CPC_CLI','F') IS NULL ALTER TABLE CPC WITH NOCHECK ADD CONSTRAINT FK_CPC_CLI FOREIGN KEY (CLICPC) " &
                     "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CAC_CLI','F') IS NULL ALTER TABLE CAC WITH NOCHECK ADD CONSTRAINT FK_CAC_CLI FOREIGN KEY (CLICAC) " &
                     "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CFC_CLI','F') IS NULL ALTER TABLE CFC WITH NOCHECK ADD CONSTRAINT FK_CFC_CLI FOREIGN KEY (CLICFC) " &
                     "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                ' This is a composite key. CLICRC 10 with DIECRC 2 needs a DIE row with CLIDIE 10
                ' and CODDIE 2, so address 2 of client 11 does not satisfy it. A NULL in either
                ' column skips the key check.
                Sql("IF OBJECT_ID('FK_CRC_DIE','F') IS NULL ALTER TABLE CRC WITH NOCHECK ADD CONSTRAINT FK_CRC_DIE FOREIGN KEY (CLICRC,DIECRC) " &
                     "REFERENCES DIE (CLIDIE,CODDIE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CPC_DIE','F') IS NULL ALTER TABLE CPC WITH NOCHECK ADD CONSTRAINT FK_CPC_DIE FOREIGN KEY (CLICPC,DIECPC) " &
                     "REFERENCES DIE (CLIDIE,CODDIE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CAC_DIE','F') IS NULL ALTER TABLE CAC WITH NOCHECK ADD CONSTRAINT FK_CAC_DIE FOREIGN KEY (CLICAC,DIECAC) " &
                     "REFERENCES DIE (CLIDIE,CODDIE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CFC_DIE','F') IS NULL ALTER TABLE CFC WITH NOCHECK ADD CONSTRAINT FK_CFC_DIE FOREIGN KEY (CLICFC,DIECFC) " &
                     "REFERENCES DIE (CLIDIE,CODDIE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                ' CPAR rows must name an existing client. DPAR lines are tied to CPAR by number
                ' further down.
                Sql("IF OBJECT_ID('FK_CPAR_CLI','F') IS NULL ALTER TABLE CPAR WITH NOCHECK ADD CONSTRAINT FK_CPAR_CLI FOREIGN KEY (CLICPAR) " &
                    "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If
            ' This must come after the client block. For these companies the address keys just
            ' created on the four client header tables are removed again, so the header DIE values
            ' are not checked against DIE.
            If Empresa("NORDEDEX") Or Empresa("FLEXO") Then
                ' Only the four DIE keys are removed. The CLI, FPA and AGE keys on the same
                ' headers stay.
                Sql("IF OBJECT_ID('FK_CRC_DIE','F') IS NOT NULL ALTER TABLE CRC DROP CONSTRAINT FK_CRC_DIE ",
                    "", False, True)

                Sql("IF OBJECT_ID('FK_CPC_DIE','F') IS NOT NULL ALTER TABLE CPC DROP CONSTRAINT FK_CPC_DIE ",
                    "", False, True)

                Sql("IF OBJECT_ID('FK_CAC_DIE','F') IS NOT NULL ALTER TABLE CAC DROP CONSTRAINT FK_CAC_DIE ",
                    "", False, True)

                Sql("IF OBJECT_ID('FK_CFC_DIE','F') IS NOT NULL ALTER TABLE CFC DROP CONSTRAINT FK_CFC_DIE ",
                    "", False, True)

            End If

            ' These are the FPA keys on the client headers. The FPA test here is separate from the
            ' CLI block above, so they are added even when CLI is skipped.
            If Not Se_Sustituye_Tabla("FPA") Then

                Sql("IF OBJECT_ID('FK_CRC_FPA','F') IS NULL ALTER TABLE CRC WITH NOCHECK ADD CONSTRAINT FK_CRC_FPA FOREIGN KEY (FPACRC) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CPC_FPA','F') IS NULL ALTER TABLE CPC WITH NOCHECK ADD CONSTRAINT FK_CPC_FPA FOREIGN KEY (FPACPC) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CAC_FPA','F') IS NULL ALTER TABLE CAC WITH NOCHECK ADD CONSTRAINT FK_CAC_FPA FOREIGN KEY (FPACAC) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CFC_FPA','F') IS NULL ALTER TABLE CFC WITH NOCHECK ADD CONSTRAINT FK_CFC_FPA FOREIGN KEY (FPACFC) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If

            ' These are the AGE keys on the client headers, skipped only when AGE is being
            ' replaced.
            If Not Se_Sustituye_Tabla("AGE") Then
                Sql("IF OBJECT_ID('FK_CRC_AGE','F') IS NULL ALTER TABLE CRC WITH NOCHECK ADD CONSTRAINT FK_CRC_AGE FOREIGN KEY (AGECRC) " &
                     "REFERENCES AGE (CODAGE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CPC_AGE','F') IS NULL ALTER TABLE CPC WITH NOCHECK ADD CONSTRAINT FK_CPC_AGE FOREIGN KEY (AGECPC) " &
                     "REFERENCES AGE (CODAGE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CAC_AGE','F') IS NULL ALTER TABLE CAC WITH NOCHECK ADD CONSTRAINT FK_CAC_AGE FOREIGN KEY (AGECAC) " &
                     "REFERENCES AGE (CODAGE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CFC_AGE','F') IS NULL ALTER TABLE CFC WITH NOCHECK ADD CONSTRAINT FK_CFC_AGE FOREIGN KEY (AGECFC) " &
                     "REFERENCES AGE (CODAGE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)
            End If
            ' DDCTC lines must name an existing MODE row. A NULL MODDDCTC passes both this key and
            ' the check, because the key ignores NULL and the check sees unknown.
            Sql("IF OBJECT_ID('FK_DDCTC_MODE','F') IS NULL ALTER TABLE DDCTC WITH NOCHECK ADD CONSTRAINT FK_DDCTC_MODE FOREIGN KEY (MODDDCTC) " &
                 "REFERENCES MODE (CODMODE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                 "", False, True)

            ' The column order (NUM, SER, DOC, TIP) must match the order of a primary key or
            ' unique key on CDCTC, or SQL Server rejects the key.
            Sql("IF OBJECT_ID('FK_DDCTC_CDCTC','F') IS NULL ALTER TABLE DDCTC WITH NOCHECK ADD CONSTRAINT FK_DDCTC_CDCTC " &
                "FOREIGN KEY (NUMDDCTC,SERDDCTC,DOCDDCTC,TIPDDCTC) " &
                "REFERENCES CDCTC (NUMCDCTC,SERCDCTC,DOCCDCTC,TIPCDCTC)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            If Not Se_Sustituye_Tabla("CLI") Then

                ' Each CDCTC key has its own ungated test: CLI, DIE, FPA or AGE being replaced
                ' skips only the key that refers to that table.
                Sql("IF OBJECT_ID('FK_CDCTC_CLI','F') IS NULL ALTER TABLE CDCTC WITH NOCHECK ADD CONSTRAINT FK_CDCTC_CLI FOREIGN KEY (CLICDCTC) " &
                     "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If

            If Not Se_Sustituye_Tabla("DIE") Then

                Sql("IF OBJECT_ID('FK_CDCTC_DIE','F') IS NULL ALTER TABLE CDCTC WITH NOCHECK ADD CONSTRAINT FK_CDCTC_DIE FOREIGN KEY (CLICDCTC,DIECDCTC) " &
                     "REFERENCES DIE (CLIDIE,CODDIE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If

            If Not Se_Sustituye_Tabla("FPA") Then

                Sql("IF OBJECT_ID('FK_CDCTC_FPA','F') IS NULL ALTER TABLE CDCTC WITH NOCHECK ADD CONSTRAINT FK_CDCTC_FPA FOREIGN KEY (FPACDCTC) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If


            If Not Se_Sustituye_Tabla("AGE") Then

                Sql("IF OBJECT_ID('FK_CDCTC_AGE','F') IS NULL ALTER TABLE CDCTC WITH NOCHECK ADD CONSTRAINT FK_CDCTC_AGE FOREIGN KEY (AGECDCTC) " &
                     "REFERENCES AGE (CODAGE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If

            Sql("IF OBJECT_ID('FK_DDCTC_MODE','F') IS NULL ALTER TABLE DDCTC WITH NOCHECK ADD CONSTRAINT FK_DDCTC_MODE FOREIGN KEY (MODDDCTC) " &
                 "REFERENCES MODE (CODMODE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                 "", False, True)

            ' DDPTC is tied to CDPTC in the same four-column order as the DDCTC key.
            Sql("IF OBJECT_ID('FK_DDPTC_CDPTC','F') IS NULL ALTER TABLE DDPTC WITH NOCHECK ADD CONSTRAINT FK_DDPTC_CDPTC " &
                "FOREIGN KEY (NUMDDPTC,SERDDPTC,DOCDDPTC,TIPDDPTC) " &
                "REFERENCES CDPTC (NUMCDPTC,SERCDPTC,DOCCDPTC,TIPCDPTC)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("PRO") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' The supplier key on CDPTC goes through Haz_Susti_Tablas, unlike the ungated CLI
                ' test used for CDCTC.
                Sql("IF OBJECT_ID('FK_CDPTC_PRO','F') IS NULL ALTER TABLE CDPTC WITH NOCHECK ADD CONSTRAINT FK_CDPTC_PRO FOREIGN KEY (PROCDPTC) " &
                    "REFERENCES PRO (CODPRO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)
            End If

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("DIP") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' Example: PROCDPTC 7 with DIECDPTC 1 needs a DIP row with PRODIP 7 and CODDIP 1.
                Sql("IF OBJECT_ID('FK_CDPTC_DIP','F') IS NULL ALTER TABLE CDPTC WITH NOCHECK ADD CONSTRAINT FK_CDPTC_DIP FOREIGN KEY (PROCDPTC,DIECDPTC) " &
                     "REFERENCES DIP (PRODIP,CODDIP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)
            End If


            If Not Se_Sustituye_Tabla("FPA") Then

                Sql("IF OBJECT_ID('FK_CDPTC_FPA','F') IS NULL ALTER TABLE CDPTC WITH NOCHECK ADD CONSTRAINT FK_CDPTC_FPA FOREIGN KEY (FPACDPTC) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If


            If Not Se_Sustituye_Tabla("AGE") Then

                Sql("IF OBJECT_ID('FK_CDPTC_AGE','F') IS NULL ALTER TABLE CDPTC WITH NOCHECK ADD CONSTRAINT FK_CDPTC_AGE FOREIGN KEY (AGECDPTC) " &
                     "REFERENCES AGE (CODAGE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("ART") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' Client detail lines must name an existing article. An insert or update with a
                ' code missing from ART is rejected.
                Sql("IF OBJECT_ID('FK_DRC_ART','F') IS NULL ALTER TABLE DRC WITH NOCHECK ADD CONSTRAINT FK_DRC_ART FOREIGN KEY (CODDRC) " &
                     "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_DPC_ART','F') IS NULL ALTER TABLE DPC WITH NOCHECK ADD CONSTRAINT FK_DPC_ART FOREIGN KEY (CODDPC) " &
                     "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_DAC_ART','F') IS NULL ALTER TABLE DAC WITH NOCHECK ADD CONSTRAINT FK_DAC_ART FOREIGN KEY (CODDAC) " &
                     "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_DFC_ART','F') IS NULL ALTER TABLE DFC WITH NOCHECK ADD CONSTRAINT FK_DFC_ART FOREIGN KEY (CODDFC) " &
                     "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                ' DPCPREP is keyed to ART through ARTDPCPREP, inside the same ART gate.
                Sql("IF OBJECT_ID('FK_DPCPREP_ART','F') IS NULL ALTER TABLE DPCPREP WITH NOCHECK ADD CONSTRAINT FK_DPCPREP_ART FOREIGN KEY (ARTDPCPREP) " &
                     "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            End If


            ' The ARA gate covers the ALM key, the client detail lot keys, the DMO lot key drops
            ' and the DORTM key.
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("ARA") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' ARA rows must name a warehouse present in ALM.
                Sql("IF OBJECT_ID('FK_ARA_ALM','F') IS NULL ALTER TABLE ARA WITH NOCHECK ADD CONSTRAINT FK_ARA_ALM FOREIGN KEY (ALMARA) " &
                    "REFERENCES ALM (CODALM)        ON DELETE NO ACTION ON UPDATE NO ACTION  ",
                    "", False, True)

                ' Example: CODDRC 'A1', ALMDRC 2 and LOTDRC 'L7' need an ARA row with those three
                ' values. A line with a NULL lot, warehouse or code is not checked by this key.
                Sql("IF OBJECT_ID('FK_DRC_ARA','F') IS NULL ALTER TABLE DRC WITH NOCHECK ADD CONSTRAINT FK_DRC_ARA FOREIGN KEY " &
                     "(CODDRC,ALMDRC,LOTDRC) REFERENCES ARA (ARTARA,ALMARA,LOTARA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_DPC_ARA','F') IS NULL ALTER TABLE DPC WITH NOCHECK ADD CONSTRAINT FK_DPC_ARA FOREIGN KEY " &
                     "(CODDPC,ALMDPC,LOTDPC) REFERENCES ARA (ARTARA,ALMARA,LOTARA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

                Sql("IF OBJECT_ID('FK_DAC_ARA','F') IS NULL ALTER TABLE DAC WITH NOCHECK ADD CONSTRAINT FK_DAC_ARA FOREIGN KEY " &
                     "(CODDAC,ALMDAC,LOTDAC) REFERENCES ARA (ARTARA,ALMARA,LOTARA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

                Sql("IF OBJECT_ID('FK_DFC_ARA','F') IS NULL ALTER TABLE DFC WITH NOCHECK ADD CONSTRAINT FK_DFC_ARA FOREIGN KEY " &
                     "(CODDFC,ALMDFC,LOTDFC) REFERENCES ARA (ARTARA,ALMARA,LOTARA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                ' The DMO lot keys are always removed inside this block and are not created here.
                Sql("IF OBJECT_ID('FK_DMO_ARA_AOR','F') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT FK_DMO_ARA_AOR ",
                    "", False, True)

                Sql("IF OBJECT_ID('FK_DMO_ARA_ADE','F') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT FK_DMO_ARA_ADE ",
                    "", False, True)

                ' This runs right after FK_DFC_ARA is added above. For these companies the key
                ' therefore does not survive this block.
                If Empresa("BELDERIX") Or Empresa("IXSAVEL") Or Empresa("RALRELIA") Then
                    Sql("IF OBJECT_ID('FK_DFC_ARA','F') IS NOT NULL ALTER TABLE DFC DROP CONSTRAINT FK_DFC_ARA ",
                        "", False, True)
                End If

                ' For this company the DORTM lot key is removed. Every other company gets it, if
                ' it is missing.
                If Empresa("VELVAVO") Then
                    Sql("IF OBJECT_ID('FK_DORTM_ARA','F') IS NOT NULL ALTER TABLE DORTM DROP CONSTRAINT FK_DORTM_ARA ",
                        "", False, True)
                Else
                    ' DORTM uses the same three-column lot key to ARA as the client detail tables.
                    Sql("IF OBJECT_ID('FK_DORTM_ARA','F') IS NULL ALTER TABLE DORTM WITH NOCHECK ADD CONSTRAINT FK_DORTM_ARA FOREIGN KEY " &
                             "(ARTDORTM,ALMDORTM,LOTDORTM) REFERENCES ARA (ARTARA,ALMARA,LOTARA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                             "", False, True)


                End If

            End If
            ' This must come after the ARA block above. With OBLCLIARA 'N', the lot foreign keys
            ' just added to the client detail tables are removed again, so lines may refer to lots
            ' that do not exist in ARA.
            If Par("OBLCLIARA") = "N" Then

                ' Only the client tables are touched here. The supplier lot keys are removed
                ' further down regardless of OBLCLIARA.
                Sql("IF OBJECT_ID('FK_DRC_ARA','F') IS NOT NULL ALTER TABLE DRC DROP CONSTRAINT FK_DRC_ARA ",
                         "", False, True)

                Sql("IF OBJECT_ID('FK_DPC_ARA','F') IS NOT NULL ALTER TABLE DPC DROP CONSTRAINT FK_DPC_ARA ",
                         "", False, True)

                Sql("IF OBJECT_ID('FK_DAC_ARA','F') IS NOT NULL ALTER TABLE DAC DROP CONSTRAINT FK_DAC_ARA ",
                        "", False, True)

                Sql("IF OBJECT_ID('FK_DFC_ARA','F') IS NOT NULL ALTER TABLE DFC DROP CONSTRAINT FK_DFC_ARA ",
                          "", False, True)

            ElseIf Glo_FrutasVerduras Then

                ' When lot keys stay in place and the fruit and vegetable mode is on, indexes on
                ' (article, warehouse, lot) are added to each detail table. The existence test
                ' looks up the index name in SYSINDEXES, so an index with that name on any table
                ' causes the step to be skipped.
                Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DRC_CODALMLOT') CREATE INDEX " &
                    "[I_DRC_CODALMLOT] ON [DRC]([CODDRC],[ALMDRC],[LOTDRC])",
                    "", False, True)

                ' A plain CREATE INDEX is nonclustered and not unique, so repeated (article,
                ' warehouse, lot) values on a table are still allowed.
                Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPC_CODALMLOT') CREATE INDEX " &
                    "[I_DPC_CODALMLOT] ON [DPC]([CODDPC],[ALMDPC],[LOTDPC])",
                    "", False, True)

                Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DAC_CODALMLOT') CREATE INDEX " &
                    "[I_DAC_CODALMLOT] ON [DAC]([CODDAC],[ALMDAC],[LOTDAC])",
                    "", False, True)

                Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DFC_CODALMLOT') CREATE INDEX " &
                    "[I_DFC_CODALMLOT] ON [DFC]([CODDFC],[ALMDFC],[LOTDFC])",
                    "", False, True)

                ' The supplier tables get these indexes too, although their lot keys are removed
                ' later in this routine.
                Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DRP_CODALMLOT') CREATE INDEX " &
                    "[I_DRP_CODALMLOT] ON [DRP]([CODDRP],[ALMDRP],[LOTDRP])",
                    "", False, True)

                Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DPP_CODALMLOT') CREATE INDEX " &
                    "[I_DPP_CODALMLOT] ON [DPP]([CODDPP],[ALMDPP],[LOTDPP])",
                    "", False, True)

                Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DAP_CODALMLOT') CREATE INDEX " &
                    "[I_DAP_CODALMLOT] ON [DAP]([CODDAP],[ALMDAP],[LOTDAP])",
                    "", False, True)

                Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DFP_CODALMLOT') CREATE INDEX " &
                    "[I_DFP_CODALMLOT] ON [DFP]([CODDFP],[ALMDFP],[LOTDFP])",
                    "", False, True)


            End If
            ' Repeated after the OBLCLIARA section so these companies are always left without
            ' FK_DFC_ARA, whichever branch ran.
            If Empresa("BELDERIX") Or Empresa("IXSAVEL") Or Empresa("RALRELIA") Then
                Sql("IF OBJECT_ID('FK_DFC_ARA','F') IS NOT NULL ALTER TABLE DFC DROP CONSTRAINT FK_DFC_ARA ",
                    "", False, True)
            End If
            ' A detail line's CDC, TIP and DOC must match an existing header's NUM, TIP and DOC.
            ' The columns are given in the same order on both sides.
            Sql("IF OBJECT_ID('FK_DRC_CRC','F') IS NULL ALTER TABLE DRC WITH NOCHECK ADD CONSTRAINT FK_DRC_CRC FOREIGN KEY (CDCDRC,TIPDRC,DOCDRC) " &
                "REFERENCES CRC (NUMCRC,TIPCRC,DOCCRC)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            ' This is the same three-column header key as DRC to CRC, matched column for column.
            Sql("IF OBJECT_ID('FK_DPC_CPC','F') IS NULL ALTER TABLE DPC WITH NOCHECK ADD CONSTRAINT FK_DPC_CPC FOREIGN KEY (CDCDPC,TIPDPC,DOCDPC) " &
                "REFERENCES CPC (NUMCPC,TIPCPC,DOCCPC)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            Sql("IF OBJECT_ID('FK_DAC_CAC','F') IS NULL ALTER TABLE DAC WITH NOCHECK ADD CONSTRAINT FK_DAC_CAC FOREIGN KEY (CDCDAC,TIPDAC,DOCDAC) " &
                "REFERENCES CAC (NUMCAC,TIPCAC,DOCCAC)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            Sql("IF OBJECT_ID('FK_DFC_CFC','F') IS NULL ALTER TABLE DFC WITH NOCHECK ADD CONSTRAINT FK_DFC_CFC FOREIGN KEY (CDCDFC,TIPDFC,DOCDFC) " &
                "REFERENCES CFC (NUMCFC,TIPCFC,DOCCFC)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            ' WDPE lists its columns as DOC, TIP, NUM, matching WCPE in that order, unlike the
            ' NUM, TIP, DOC order of the other header keys.
            Sql("IF OBJECT_ID('FK_WDPE_WCPE','F') IS NULL ALTER TABLE WDPE WITH NOCHECK ADD CONSTRAINT FK_WDPE_WCPE FOREIGN KEY (DOCWDPE,TIPWDPE,NUMWDPE) " &
                "REFERENCES WCPE (DOCWCPE,TIPWCPE,NUMWCPE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            Sql("IF OBJECT_ID('FK_DMO_CMO','F') IS NULL ALTER TABLE DMO WITH NOCHECK ADD CONSTRAINT FK_DMO_CMO FOREIGN KEY (NUMDMO,TIPDMO,DOCDMO) " &
                "REFERENCES CMO (NUMCMO,TIPCMO,DOCCMO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            ' DPAR links to CPAR by number alone.
            Sql("IF OBJECT_ID('FK_DPAR_CPAR','F') IS NULL ALTER TABLE DPAR WITH NOCHECK ADD CONSTRAINT FK_DPAR_CPAR FOREIGN KEY (NUMDPAR) " &
                "REFERENCES CPAR (NUMCPAR)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            ' DHO lines must point at an existing CHO number. With NO ACTION, a CHO row cannot be
            ' deleted while DHO lines refer to it.
            Sql("IF OBJECT_ID('FK_DHO_CHO','F') IS NULL ALTER TABLE DHO WITH NOCHECK ADD CONSTRAINT FK_DHO_CHO FOREIGN KEY (CHODHO) " &
                "REFERENCES CHO (NUMCHO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            ' The DES to CES key, on article, client and type, is added only for this company.
            If Empresa("DRARETO") Then
                ' For this company, DES rows must match a CES row on article, client and type
                ' together.
                Sql("IF OBJECT_ID('FK_DES_CES','F') IS NULL ALTER TABLE DES WITH NOCHECK ADD CONSTRAINT FK_DES_CES FOREIGN KEY (ARTDES,CLIDES,TIPDES) " &
                    "REFERENCES CES (ARTCES,CLICES,TIPCES)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)
            End If

            ' DGEX rows must name an existing GEX code. This key has no gate.
            Sql("IF OBJECT_ID('FK_DGEX_GEX','F') IS NULL ALTER TABLE DGEX WITH NOCHECK ADD CONSTRAINT FK_DGEX_GEX FOREIGN KEY (CODDGEX) " &
                "REFERENCES GEX (CODGEX)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("PRO") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then
                ' FK_PRO_DIP is removed and not created again. Supplier addresses are instead
                ' checked from the supplier headers to DIP.
                Sql("IF OBJECT_ID('FK_PRO_DIP','F') IS NOT NULL ALTER TABLE PRO DROP CONSTRAINT FK_PRO_DIP ",
                    "", False, True)

                ' The PRO to AGE key has no AGE test of its own. Only the PRO gate controls it.
                Sql("IF OBJECT_ID('FK_PRO_AGE','F') IS NULL ALTER TABLE PRO WITH NOCHECK ADD CONSTRAINT FK_PRO_AGE FOREIGN KEY (AGEPRO) " &
                    "REFERENCES AGE (CODAGE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)

                ' The FPA key on PRO is skipped only when FPA is being replaced and PRO is not.
                If Not (Se_Sustituye_Tabla("FPA") And Not Se_Sustituye_Tabla("PRO")) Then

                    Sql("IF OBJECT_ID('FK_PRO_FPA','F') IS NULL ALTER TABLE PRO WITH NOCHECK ADD CONSTRAINT FK_PRO_FPA FOREIGN KEY (FPAPRO) " &
                        "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)

                End If

                ' The supplier header keys to PRO share the PRO gate, so a replaced PRO leaves all
                ' of them as they are.
                Sql("IF OBJECT_ID('FK_CRP_PRO','F') IS NULL ALTER TABLE CRP WITH NOCHECK ADD CONSTRAINT FK_CRP_PRO FOREIGN KEY (PROCRP) " &
                     "REFERENCES PRO (CODPRO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CPP_PRO','F') IS NULL ALTER TABLE CPP WITH NOCHECK ADD CONSTRAINT FK_CPP_PRO FOREIGN KEY (PROCPP) " &
                      "REFERENCES PRO (CODPRO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

                Sql("IF OBJECT_ID('FK_CAP_PRO','F') IS NULL ALTER TABLE CAP WITH NOCHECK ADD CONSTRAINT FK_CAP_PRO FOREIGN KEY (PROCAP) " &
                      "REFERENCES PRO (CODPRO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

                Sql("IF OBJECT_ID('FK_CFP_PRO','F') IS NULL ALTER TABLE CFP WITH NOCHECK ADD CONSTRAINT FK_CFP_PRO FOREIGN KEY (PROCFP) " &
                     "REFERENCES PRO (CODPRO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)
            End If
            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("DIP") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then


                ' This is a composite key: a supplier header's (PRO, DIE) pair must exist in DIP.
                Sql("IF OBJECT_ID('FK_CRP_DIP','F') IS NULL ALTER TABLE CRP WITH NOCHECK ADD CONSTRAINT FK_CRP_DIP FOREIGN KEY (PROCRP,DIECRP) " &
                     "REFERENCES DIP (PRODIP,CODDIP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CPP_DIP','F') IS NULL ALTER TABLE CPP WITH NOCHECK ADD CONSTRAINT FK_CPP_DIP FOREIGN KEY (PROCPP,DIECPP) " &
                     "REFERENCES DIP (PRODIP,CODDIP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CAP_DIP','F') IS NULL ALTER TABLE CAP WITH NOCHECK ADD CONSTRAINT FK_CAP_DIP FOREIGN KEY (PROCAP,DIECAP) " &
                     "REFERENCES DIP (PRODIP,CODDIP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CFP_DIP','F') IS NULL ALTER TABLE CFP WITH NOCHECK ADD CONSTRAINT FK_CFP_DIP FOREIGN KEY (PROCFP,DIECFP) " &
                     "REFERENCES DIP (PRODIP,CODDIP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)
            End If

            If Not Se_Sustituye_Tabla("FPA") Then

                ' These are the FPA keys on the supplier headers, under the ungated FPA test.
                Sql("IF OBJECT_ID('FK_CRP_FPA','F') IS NULL ALTER TABLE CRP WITH NOCHECK ADD CONSTRAINT FK_CRP_FPA FOREIGN KEY (FPACRP) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CPP_FPA','F') IS NULL ALTER TABLE CPP WITH NOCHECK ADD CONSTRAINT FK_CPP_FPA FOREIGN KEY (FPACPP) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CAP_FPA','F') IS NULL ALTER TABLE CAP WITH NOCHECK ADD CONSTRAINT FK_CAP_FPA FOREIGN KEY (FPACAP) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

                Sql("IF OBJECT_ID('FK_CFP_FPA','F') IS NULL ALTER TABLE CFP WITH NOCHECK ADD CONSTRAINT FK_CFP_FPA FOREIGN KEY (FPACFP) " &
                     "REFERENCES FPA (CODFPA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)
            End If

            GuardaFic = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("ART") Then
                    GuardaFic = False
                End If
            End If

            If GuardaFic Then

                ' Supplier detail lines must name an existing article, under the same gated ART
                ' test as the client detail keys.
                Sql("IF OBJECT_ID('FK_DRP_ART','F') IS NULL ALTER TABLE DRP WITH NOCHECK ADD CONSTRAINT FK_DRP_ART FOREIGN KEY (CODDRP) " &
                            "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                            "", False, True)

                Sql("IF OBJECT_ID('FK_DPP_ART','F') IS NULL ALTER TABLE DPP WITH NOCHECK ADD CONSTRAINT FK_DPP_ART FOREIGN KEY (CODDPP) " &
                          "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                          "", False, True)

                Sql("IF OBJECT_ID('FK_DAP_ART','F') IS NULL ALTER TABLE DAP WITH NOCHECK ADD CONSTRAINT FK_DAP_ART FOREIGN KEY (CODDAP) " &
                           "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                           "", False, True)

                Sql("IF OBJECT_ID('FK_DFP_ART','F') IS NULL ALTER TABLE DFP WITH NOCHECK ADD CONSTRAINT FK_DFP_ART FOREIGN KEY (CODDFP) " &
                                  "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                                  "", False, True)

                ' CES and DES are tied to ART inside the same ART gate. DES points at ART through
                ' its MATDES column.
                Sql("IF OBJECT_ID('FK_CES_ART','F') IS NULL ALTER TABLE CES WITH NOCHECK ADD CONSTRAINT FK_CES_ART FOREIGN KEY (ARTCES) " &
                        "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)

                Sql("IF OBJECT_ID('FK_DES_MAT','F') IS NULL ALTER TABLE DES WITH NOCHECK ADD CONSTRAINT FK_DES_MAT FOREIGN KEY (MATDES) " &
                       "REFERENCES ART (CODART)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                       "", False, True)

            End If

            ' Lot keys on the supplier detail tables are always removed here and never created, so
            ' purchase lines are not checked against ARA.
            Sql("IF OBJECT_ID('FK_DRP_ARA','F') IS NOT NULL ALTER TABLE DRP DROP CONSTRAINT FK_DRP_ARA ",
                "", False, True)

            Sql("IF OBJECT_ID('FK_DPP_ARA','F') IS NOT NULL ALTER TABLE DPP DROP CONSTRAINT FK_DPP_ARA ",
                "", False, True)

            Sql("IF OBJECT_ID('FK_DAP_ARA','F') IS NOT NULL ALTER TABLE DAP DROP CONSTRAINT FK_DAP_ARA ",
               "", False, True)

            Sql("IF OBJECT_ID('FK_DFP_ARA','F') IS NOT NULL ALTER TABLE DFP DROP CONSTRAINT FK_DFP_ARA ",
                "", False, True)

            ' Supplier detail lines must match a supplier header on (CDP, TIP, DOC) against (NUM,
            ' TIP, DOC).
            Sql("IF OBJECT_ID('FK_DRP_CRP','F') IS NULL ALTER TABLE DRP WITH NOCHECK ADD CONSTRAINT FK_DRP_CRP FOREIGN KEY (CDPDRP,TIPDRP,DOCDRP) " &
                         "REFERENCES CRP (NUMCRP,TIPCRP,DOCCRP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                         "", False, True)

            Sql("IF OBJECT_ID('FK_DPP_CPP','F') IS NULL ALTER TABLE DPP WITH NOCHECK ADD CONSTRAINT FK_DPP_CPP FOREIGN KEY (CDPDPP,TIPDPP,DOCDPP) " &
                     "REFERENCES CPP (NUMCPP,TIPCPP,DOCCPP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)

            Sql("IF OBJECT_ID('FK_DAP_CAP','F') IS NULL ALTER TABLE DAP WITH NOCHECK ADD CONSTRAINT FK_DAP_CAP FOREIGN KEY (CDPDAP,TIPDAP,DOCDAP) " &
                      "REFERENCES CAP (NUMCAP,TIPCAP,DOCCAP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

            Sql("IF OBJECT_ID('FK_DFP_CFP','F') IS NULL ALTER TABLE DFP WITH NOCHECK ADD CONSTRAINT FK_DFP_CFP FOREIGN KEY (CDPDFP,TIPDFP,DOCDFP) " &
                      "REFERENCES CFP (NUMCFP,TIPCFP,DOCCFP)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

            ' Cost centre keys for the eight detail tables. Unlike most keys here, they are always
            ' dropped first. This means a change to OBLDCODOCU or to the key text takes effect on
            ' every run, and setting the flag off removes them.
            For Ind = 1 To 8

                ' The Select maps Ind 1 to 8 onto the four client and four supplier detail tables.
                Select Case Ind
                    Case 1
                        nomtab = "DRC"
                    Case 2
                        nomtab = "DPC"
                    Case 3
                        nomtab = "DAC"
                    Case 4
                        nomtab = "DFC"
                    Case 5
                        nomtab = "DRP"
                    Case 6
                        nomtab = "DPP"
                    Case 7
                        nomtab = "DAP"
                    Case 8
                        nomtab = "DFP"
                End Select

                ' Both cost centre keys are dropped on every pass. Example: Ind 5 removes
                ' FK_DRP_DCO and FK_DRP_CCO from DRP.
                Sql("IF OBJECT_ID('FK_" & nomtab & "_DCO','F') IS NOT NULL ALTER TABLE " & nomtab & " DROP CONSTRAINT FK_" &
                    nomtab & "_DCO  ", "", False, True)

                Sql("IF OBJECT_ID('FK_" & nomtab & "_CCO','F') IS NOT NULL ALTER TABLE " & nomtab & " DROP CONSTRAINT FK_" &
                   nomtab & "_CCO  ", "", False, True)

                ' The drops have just run, so with the parameter at 'S' the IS NULL tests below
                ' always find the names free.
                If Par("OBLDCODOCU") = "S" Then

                    ' The column pair (CCO, FAS) must line up, in that order, with DCO (CCODCO,
                    ' FASDCO). SQL Server requires the referenced columns to form a primary key or
                    ' unique key on DCO.
                    Sql("IF OBJECT_ID('FK_" & nomtab & "_DCO','F') IS NULL ALTER TABLE " & nomtab & " WITH NOCHECK ADD CONSTRAINT FK_" &
                        nomtab & "_DCO FOREIGN KEY (CCO" & nomtab & ",FAS" & nomtab & ") " &
                        "REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)

                    ' The CCO column is checked on its own against CCO as well as in the (CCO,
                    ' FAS) pair. Example: CCODRC 3 with FASDRC 2 needs a CCO row 3 and a DCO row
                    ' (3, 2).
                    Sql("IF OBJECT_ID('FK_" & nomtab & "_CCO','F') IS NULL ALTER TABLE " & nomtab & " WITH NOCHECK ADD CONSTRAINT FK_" &
                        nomtab & "_CCO FOREIGN KEY (CCO" & nomtab & ") " &
                        "REFERENCES CCO (CODCCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)
                End If

            Next

            ' DF1, DF2, DF3 and DF5 all point at CFA through (CFA, TIP, DOC). These keys have no
            ' replacement gate.
            Sql("IF OBJECT_ID('FK_DF1_CFA','F') IS NULL ALTER TABLE DF1 WITH NOCHECK ADD CONSTRAINT FK_DF1_CFA FOREIGN KEY (CFADF1,TIPDF1,DOCDF1) " &
                                                      "REFERENCES CFA (NUMCFA,TIPCFA,DOCCFA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                                                       "", False, True)

            Sql("IF OBJECT_ID('FK_DF2_CFA','F') IS NULL ALTER TABLE DF2 WITH NOCHECK ADD CONSTRAINT FK_DF2_CFA FOREIGN KEY (CFADF2,TIPDF2,DOCDF2) " &
                                                      "REFERENCES CFA (NUMCFA,TIPCFA,DOCCFA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                                                       "", False, True)

            Sql("IF OBJECT_ID('FK_DF3_CFA','F') IS NULL ALTER TABLE DF3 WITH NOCHECK ADD CONSTRAINT FK_DF3_CFA FOREIGN KEY (CFADF3,TIPDF3,DOCDF3) " &
                                                      "REFERENCES CFA (NUMCFA,TIPCFA,DOCCFA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                                                       "", False, True)


            Sql("IF OBJECT_ID('FK_DF5_CFA','F') IS NULL ALTER TABLE DF5 WITH NOCHECK ADD CONSTRAINT FK_DF5_CFA FOREIGN KEY (CFADF5,TIPDF5,DOCDF5) " &
                                                      "REFERENCES CFA (NUMCFA,TIPCFA,DOCCFA)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                                                       "", False, True)
            ' The same drop-then-optionally-add pattern for the cost centre keys of DHO, HOPE and
            ' DMO. DMO has two pairs, one for the ORI columns and one for the DES columns.
            Sql("IF OBJECT_ID('FK_DHO_DCO','F') IS NOT NULL ALTER TABLE DHO DROP CONSTRAINT FK_DHO_DCO    ",
                  "", False, True)
            Sql("IF OBJECT_ID('FK_HOPE_DCO','F') IS NOT NULL ALTER TABLE HOPE DROP CONSTRAINT FK_HOPE_DCO    ",
                "", False, True)
            Sql("IF OBJECT_ID('FK_DMO_DCOORI','F') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT FK_DMO_DCOORI    ",
                 "", False, True)
            Sql("IF OBJECT_ID('FK_DMO_DCODES','F') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT FK_DMO_DCODES    ",
                "", False, True)
            Sql("IF OBJECT_ID('FK_DHO_CCO','F') IS NOT NULL ALTER TABLE DHO DROP CONSTRAINT FK_DHO_CCO    ",
                  "", False, True)
            Sql("IF OBJECT_ID('FK_HOPE_CCO','F') IS NOT NULL ALTER TABLE HOPE DROP CONSTRAINT FK_HOPE_CCO    ",
                  "", False, True)
            Sql("IF OBJECT_ID('FK_DMO_CCOORI','F') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT FK_DMO_CCOORI    ",
                 "", False, True)
            Sql("IF OBJECT_ID('FK_DMO_CCODES','F') IS NOT NULL ALTER TABLE DMO DROP CONSTRAINT FK_DMO_CCODES    ",
               "", False, True)


            ' These keys are created only when OBLDCODOCU is 'S'. Otherwise the drops above leave
            ' these tables with no cost centre keys at all.
            If Par("OBLDCODOCU") = "S" Then

                ' Each table's cost centre and phase pair must exist in DCO. DMO's ORI and DES
                ' pairs get separate keys.
                Sql("IF OBJECT_ID('FK_DHO_DCO','F') IS NULL ALTER TABLE DHO WITH NOCHECK ADD CONSTRAINT FK_DHO_DCO " &
                    "FOREIGN KEY (CCODHO,FASDHO) " &
                    "REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                     "", False, True)


                Sql("IF OBJECT_ID('FK_HOPE_DCO','F') IS NULL ALTER TABLE HOPE WITH NOCHECK ADD CONSTRAINT FK_HOPE_DCO " &
                   "FOREIGN KEY (CCOHOPE,FASHOPE) " &
                   "REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)


                Sql("IF OBJECT_ID('FK_DMO_DCOORI','F') IS NULL ALTER TABLE DMO WITH NOCHECK ADD CONSTRAINT FK_DMO_DCOORI " &
                   "FOREIGN KEY (CCOORIDMO,FASORIDMO) " &
                   "REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)


                Sql("IF OBJECT_ID('FK_DMO_DCODES','F') IS NULL ALTER TABLE DMO WITH NOCHECK ADD CONSTRAINT FK_DMO_DCODES " &
                   "FOREIGN KEY (CCODESDMO,FASDESDMO) " &
                   "REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)

                ' These single-column keys on CCO come in addition to the DCO pair keys above.
                Sql("IF OBJECT_ID('FK_DHO_CCO','F') IS NULL ALTER TABLE DHO WITH NOCHECK ADD CONSTRAINT FK_DHO_CCO " &
                  "FOREIGN KEY (CCODHO) " &
                  "REFERENCES CCO (CODCCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                  "", False, True)


                Sql("IF OBJECT_ID('FK_HOPE_CCO','F') IS NULL ALTER TABLE HOPE WITH NOCHECK ADD CONSTRAINT FK_HOPE_CCO " &
                  "FOREIGN KEY (CCOHOPE) " &
                  "REFERENCES CCO (CODCCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                  "", False, True)


                Sql("IF OBJECT_ID('FK_DMO_CCOORI','F') IS NULL ALTER TABLE DMO WITH NOCHECK ADD CONSTRAINT FK_DMO_CCOORI " &
                  "FOREIGN KEY (CCOORIDMO) " &
                  "REFERENCES CCO (CODCCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                  "", False, True)


                Sql("IF OBJECT_ID('FK_DMO_CCODES','F') IS NULL ALTER TABLE DMO WITH NOCHECK ADD CONSTRAINT FK_DMO_CCODES " &
                  "FOREIGN KEY (CCODESDMO) " &
                  "REFERENCES CCO (CODCCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                  "", False, True)

            End If

            ' The DCO, MAECCO, DASC, DCOR and DVCCO keys do not depend on OBLDCODOCU. They are
            ' only ever added when missing.
            Sql("IF OBJECT_ID('FK_DCO_CCO','F') IS NULL ALTER TABLE DCO WITH NOCHECK ADD CONSTRAINT FK_DCO_CCO FOREIGN KEY (CCODCO) " &
                      "REFERENCES CCO (CODCCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

            ' DCO itself points at CCO and at FAS. A (CCO, FAS) pair stored in DCO must name an
            ' existing cost centre and an existing phase.
            Sql("IF OBJECT_ID('FK_DCO_FAS','F') IS NULL ALTER TABLE DCO WITH NOCHECK ADD CONSTRAINT FK_DCO_FAS FOREIGN KEY (FASDCO) " &
                      "REFERENCES FAS (CODFAS)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

            ' MAECCO, DASC, DCOR and DVCCO all reference DCO through their own cost centre and
            ' phase pairs. For DCOR these are the DES columns.
            Sql("IF OBJECT_ID('FK_MAECCO_DCO','F') IS NULL ALTER TABLE MAECCO WITH NOCHECK ADD CONSTRAINT FK_MAECCO_DCO FOREIGN KEY (CCOMAECCO,FASMAECCO)" &
                      " REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

            Sql("IF OBJECT_ID('FK_DASC_DCO','F') IS NULL ALTER TABLE DASC WITH NOCHECK ADD CONSTRAINT FK_DASC_DCO FOREIGN KEY (CCODASC,FASDASC)" &
                " REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            Sql("IF OBJECT_ID('FK_DCOR_DCO','F') IS NULL ALTER TABLE DCOR WITH NOCHECK ADD CONSTRAINT FK_DCOR_DCO FOREIGN KEY (CCODESDCOR,FASDESDCOR)" &
                " REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            Sql("IF OBJECT_ID('FK_DVCCO_DCO','F') IS NULL ALTER TABLE DVCCO WITH NOCHECK ADD CONSTRAINT FK_DVCCO_DCO FOREIGN KEY (CCODVCCO,FASDVCCO)" &
                " REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            ' DVCCO lines must name an existing CVCCO number.
            Sql("IF OBJECT_ID('FK_DVCCO_CVCCO','F') IS NULL ALTER TABLE DVCCO WITH NOCHECK ADD CONSTRAINT FK_DVCCO_CVCCO FOREIGN KEY (NUMDVCCO)" &
                " REFERENCES CVCCO (NUMCVCCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                "", False, True)

            ' Account keys to MAE are skipped when MAE is being replaced. The test does not look
            ' at Haz_Susti_Tablas.
            If Not Se_Sustituye_Tabla("MAE") Then

                Sql("IF OBJECT_ID('FK_MAECCO_MAE','F') IS NULL ALTER TABLE MAECCO WITH NOCHECK ADD CONSTRAINT FK_MAECCO_MAE FOREIGN KEY" &
                    " (CLVMAECCO) REFERENCES MAE (CLVMAE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)

            End If

            ' Example: a DAS row with ASIDAS 150 and TIPDAS 'N' needs a CAS row with ASICAS 150
            ' and TIPCAS 'N'.
            Sql("IF OBJECT_ID('FK_DAS_CAS','F') IS NULL ALTER TABLE DAS WITH NOCHECK ADD CONSTRAINT FK_DAS_CAS FOREIGN KEY (ASIDAS,TIPDAS) " &
                       "REFERENCES CAS (ASICAS,TIPCAS)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                       "", False, True)

            Sql("IF OBJECT_ID('FK_DAST_CAS','F') IS NULL ALTER TABLE DAST WITH NOCHECK ADD CONSTRAINT FK_DAST_CAS FOREIGN KEY (ASIDAST,TIPDAST) " &
                                          "REFERENCES CAS (ASICAS,TIPCAS)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                                          "", False, True)

            Sql("IF OBJECT_ID('FK_DASC_CAS','F') IS NULL ALTER TABLE DASC WITH NOCHECK ADD CONSTRAINT FK_DASC_CAS FOREIGN KEY (ASIDASC,TIPDASC) " &
                       "REFERENCES CAS (ASICAS,TIPCAS)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                       "", False, True)

            If Not Se_Sustituye_Tabla("MAE") Then

                ' DAST and DAS account columns must exist in MAE unless MAE is being replaced.
                Sql("IF OBJECT_ID('FK_DAST_MAE','F') IS NULL ALTER TABLE DAST WITH NOCHECK ADD CONSTRAINT FK_DAST_MAE FOREIGN KEY (CUEDAST) " &
                   "REFERENCES MAE (CLVMAE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                   "", False, True)


                Sql("IF OBJECT_ID('FK_DAS_MAE','F') IS NULL ALTER TABLE DAS WITH NOCHECK ADD CONSTRAINT FK_DAS_MAE FOREIGN KEY (CUEDAS) " &
                    "REFERENCES MAE (CLVMAE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)

            End If

            ' With PORTA 'S', receivables are tied to their collections through COB to CAR, and
            ' the CAR to MAE account key is removed. Without PORTA, the account key is added
            ' instead. FK_COB_CAR is not removed in that branch, so once it has been created it
            ' stays.
            If Par("PORTA") = "S" Then

                Sql("IF OBJECT_ID('FK_CAR_MAE','F') IS NOT NULL ALTER TABLE CAR DROP CONSTRAINT FK_CAR_MAE",
                    "", False, True)

                ' This is a four-column key: a COB row must match a CAR row on CDC, NRC, TIP and
                ' DOC.
                Sql("IF OBJECT_ID('FK_COB_CAR','F') IS NULL ALTER TABLE COB WITH NOCHECK ADD CONSTRAINT FK_COB_CAR FOREIGN KEY (CDCCOB,NRCCOB,TIPCOB,DOCCOB) " &
                        "REFERENCES CAR (CDCCAR,NRCCAR,TIPCAR,DOCCAR)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)

            Else

                If Not Se_Sustituye_Tabla("MAE") Then

                    Sql("IF OBJECT_ID('FK_CAR_MAE','F') IS NULL ALTER TABLE CAR WITH NOCHECK ADD CONSTRAINT FK_CAR_MAE FOREIGN KEY (CUECAR) " &
                        "REFERENCES MAE (CLVMAE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)

                End If

            End If


            If Not Se_Sustituye_Tabla("CLI") Then

                ' The CAR check allowed negative client codes, but this key still requires the
                ' code to exist in CLI.
                Sql("IF OBJECT_ID('FK_CAR_CLI','F') IS NULL ALTER TABLE CAR WITH NOCHECK ADD CONSTRAINT FK_CAR_CLI FOREIGN KEY (CLICAR) " &
                    "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                    "", False, True)


            End If

            If Not Se_Sustituye_Tabla("MAE") Then

                Sql("IF OBJECT_ID('FK_CPR_MAE','F') IS NULL ALTER TABLE CPR WITH NOCHECK ADD CONSTRAINT FK_CPR_MAE FOREIGN KEY (CUECPR) " &
                      "REFERENCES MAE (CLVMAE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                      "", False, True)

                ' INM has three account columns, each with its own key to MAE, so every one of
                ' them must be an existing account.
                Sql("IF OBJECT_ID('FK_INM_1_MAE','F') IS NULL ALTER TABLE INM WITH NOCHECK ADD CONSTRAINT FK_INM_1_MAE FOREIGN KEY (CUEINM) " &
                         "REFERENCES MAE (CLVMAE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                         "", False, True)

                Sql("IF OBJECT_ID('FK_INM_2_MAE','F') IS NULL ALTER TABLE INM WITH NOCHECK ADD CONSTRAINT FK_INM_2_MAE FOREIGN KEY (GASINM) " &
                         "REFERENCES MAE (CLVMAE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                         "", False, True)

                Sql("IF OBJECT_ID('FK_INM_3_MAE','F') IS NULL ALTER TABLE INM WITH NOCHECK ADD CONSTRAINT FK_INM_3_MAE FOREIGN KEY (ACUINM) " &
                         "REFERENCES MAE (CLVMAE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                         "", False, True)

            End If

            If Not Se_Sustituye_Tabla("PRO") Then

                ' PRO is tested here without Haz_Susti_Tablas, unlike the gated PRO blocks
                ' earlier.
                Sql("IF OBJECT_ID('FK_CPR_PRO','F') IS NULL ALTER TABLE CPR WITH NOCHECK ADD CONSTRAINT FK_CPR_PRO FOREIGN KEY (PROCPR) " &
                             "REFERENCES PRO (CODPRO)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                             "", False, True)

            End If


            If Not Se_Sustituye_Tabla("CLI") Then


                ' VCLI rows must name an existing client, under the ungated CLI test.
                Sql("IF OBJECT_ID('FK_VCLI_CLI','F') IS NULL ALTER TABLE VCLI WITH NOCHECK ADD CONSTRAINT FK_VCLI_CLI FOREIGN KEY (CLIVCLI) " &
                         "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                         "", False, True)

            End If


            ' The O_INF to CLI key is added only for this company. For others, a key already
            ' present is left untouched.
            If Empresa("PRIBEBEX") Then

                Sql("IF OBJECT_ID('FK_O_INF_CLI','F') IS NULL ALTER TABLE O_INF WITH NOCHECK ADD CONSTRAINT FK_O_INF_CLI FOREIGN KEY (CLIO_INF) " &
                              "REFERENCES CLI (CODCLI)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                              "", False, True)

            End If


            ' RIT pairs BAL with each of its CO columns and matches them against ITE (BAL, CO1).
            Sql("IF OBJECT_ID('FK_RIT_ITE_CO1','F') IS NULL ALTER TABLE RIT WITH NOCHECK ADD CONSTRAINT FK_RIT_ITE_CO1 " &
                "FOREIGN KEY (BALRIT,CO1RIT) REFERENCES ITE (BALITE,CO1ITE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)

            ' Both CO1RIT and CO2RIT are checked against the CO1ITE column of ITE, within the same
            ' BAL value.
            Sql("IF OBJECT_ID('FK_RIT_ITE_CO2','F') IS NULL ALTER TABLE RIT WITH NOCHECK ADD CONSTRAINT FK_RIT_ITE_CO2 " &
                "FOREIGN KEY (BALRIT,CO2RIT) REFERENCES ITE (BALITE,CO1ITE)       ON DELETE NO ACTION ON UPDATE NO ACTION ",
                        "", False, True)
            Sql("IF OBJECT_ID('HUE_RESTRICCIONES','C') IS NOT NULL ALTER TABLE HUE DROP CONSTRAINT HUE_RESTRICCIONES",
                "", False, True)

            ' HUE rejects only 0. Negative numbers pass.
            Sql("ALTER TABLE HUE WITH NOCHECK ADD CONSTRAINT HUE_RESTRICCIONES CHECK (NUMHUE <> 0) ",
                "", False, True)

            ' Each series table accepts only codes whose first two letters match the document
            ' prefix of its header table, for example 'PR' for CRC and 'FA' for CFC.
            Sql("IF OBJECT_ID('SERCRC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE SERCRC DROP CONSTRAINT SERCRC_RESTRICCIONES",
                "", False, True)

            ' Example: CODSERCRC 'PR01' passes and 'FA01' fails. A NULL code gives a NULL
            ' SUBSTRING, so it passes.
            Sql("ALTER TABLE SERCRC WITH NOCHECK ADD CONSTRAINT SERCRC_RESTRICCIONES CHECK " &
                "(SUBSTRING(CODSERCRC,1,2) IN ('PR') )",
                "", False, True)

            Sql("IF OBJECT_ID('SERCPC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE SERCPC DROP CONSTRAINT SERCPC_RESTRICCIONES",
                "", False, True)

            ' Besides the 'PE' prefix, the exact code 'TIP' is also accepted.
            Sql("ALTER TABLE SERCPC WITH NOCHECK ADD CONSTRAINT SERCPC_RESTRICCIONES CHECK " &
                "(SUBSTRING(CODSERCPC,1,2) IN ('PE') OR CODSERCPC = 'TIP' )",
                "", False, True)

            Sql("IF OBJECT_ID('SERCAC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE SERCAC DROP CONSTRAINT SERCAC_RESTRICCIONES",
                "", False, True)

            ' SERCAC accepts the same two prefixes as the CAC header check, without the extra 'A'
            ' case used for one company.
            Sql("ALTER TABLE SERCAC WITH NOCHECK ADD CONSTRAINT SERCAC_RESTRICCIONES CHECK " &
                "(SUBSTRING(CODSERCAC,1,2) IN ('AL','TI') )",
                "", False, True)

            Sql("IF OBJECT_ID('SERCFC_RESTRICCIONES','C') IS NOT NULL ALTER TABLE SERCFC DROP CONSTRAINT SERCFC_RESTRICCIONES",
                "", False, True)

            Sql("ALTER TABLE SERCFC WITH NOCHECK ADD CONSTRAINT SERCFC_RESTRICCIONES CHECK " &
                "(SUBSTRING(CODSERCFC,1,2) IN ('FA') )",
                "", False, True)

            Sql("IF OBJECT_ID('SERCRP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE SERCRP DROP CONSTRAINT SERCRP_RESTRICCIONES",
                "", False, True)

            ' SERCRP uses the 'PR' prefix, the same as SERCRC and the CRP header check.
            Sql("ALTER TABLE SERCRP WITH NOCHECK ADD CONSTRAINT SERCRP_RESTRICCIONES CHECK " &
                "(SUBSTRING(CODSERCRP,1,2) IN ('PR') )",
                "", False, True)

            Sql("IF OBJECT_ID('SERCPP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE SERCPP DROP CONSTRAINT SERCPP_RESTRICCIONES",
                "", False, True)

            ' SERCPP uses 'PE' only, matching CPP, with no 'TIP' exception.
            Sql("ALTER TABLE SERCPP WITH NOCHECK ADD CONSTRAINT SERCPP_RESTRICCIONES CHECK " &
                "(SUBSTRING(CODSERCPP,1,2) IN ('PE') )",
                "", False, True)


            Sql("IF OBJECT_ID('SERCAP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE SERCAP DROP CONSTRAINT SERCAP_RESTRICCIONES",
                "", False, True)

            ' SERCAP allows only 'AL', as CAP does, so 'TI' series are rejected here.
            Sql("ALTER TABLE SERCAP WITH NOCHECK ADD CONSTRAINT SERCAP_RESTRICCIONES CHECK " &
                "(SUBSTRING(CODSERCAP,1,2) IN ('AL') )",
                "", False, True)


            Sql("IF OBJECT_ID('SERCFP_RESTRICCIONES','C') IS NOT NULL ALTER TABLE SERCFP DROP CONSTRAINT SERCFP_RESTRICCIONES",
                "", False, True)

            ' SERCFP uses 'FA', matching the CFP header check.
            Sql("ALTER TABLE SERCFP WITH NOCHECK ADD CONSTRAINT SERCFP_RESTRICCIONES CHECK " &
                "(SUBSTRING(CODSERCFP,1,2) IN ('FA') )",
                "", False, True)
        End If

    End Sub



End Module
