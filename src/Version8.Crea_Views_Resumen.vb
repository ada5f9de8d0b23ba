' Turns the current database into a combined summary of the databases named in EMP. It copies
' missing ALM and FAM rows into local tables. It then replaces any local table or view named M01,
' M02, M03, PRE, ART, CLI, PRO, MAE, PAL, PCL, PPL, CCO, DCO, FAS, CAR, CPR or PRM with a view
' over a UNION ALL of the same-named table in each listed database. Each view's column list comes
' from the first listed database, wrapped in MAX by default, then edited by string replacement so
' key columns are grouped, quantity and amount columns are summed and long text columns are cast.
' One UNION ALL template, built once, is specialised per table by substitution. A last view pairs
' two years of the new M01 view, so it must come after M01 is rebuilt, and two Restricciones calls
' bracket the whole rebuild.
Partial Module Version8
    Public Sub Crea_Views_Resumen()
        ' Views runs first and unconditionally, even when no database list is set and nothing else
        ' gets created.
        Views()

        Dim ASQL As String
        ASQL = "SELECT RESEMP FROM EMP WHERE CODEMP = 1"

        Dim NOMBASES, UNIONES, CAMPOS, CAMPOSC As String
        Dim ARRCAMPOS() As String
        Dim I As Int16
        Dim DS As DataSet
        Dim NOMVISTA As String
        ' Rows(0)(0) reads the first column of the first row directly, so the query must return at
        ' least one row; otherwise it throws before any object is changed.
        NOMBASES = [Cadena](Sel(ASQL, "", "", False, False, "", "", False).Tables(0).Rows(0)(0))

        ' Everything below, both Restricciones calls included, runs only when Nada returns False
        ' for the name list; otherwise the procedure ends after Views.
        If Not Nada(NOMBASES, False) Then
            ARRCAMPOS = Get_Campos_Coma(NOMBASES)
            ' Every loop over the split names runs from index 1 to UBound, so element 0 is never
            ' used as a database name, and ARRCAMPOS(1) serves later as the reference database for
            ' column lists.
            For I = 1 To UBound(ARRCAMPOS)
                ' Databases are handled in list order and each INSERT sees the rows added by
                ' earlier ones, so when two databases share a CODALM the row from the earlier
                ' database is kept and later ones are skipped. SELECT * needs the local ALM to
                ' have the same columns, in the same order, as each source ALM.
                Sql("INSERT INTO ALM SELECT * FROM " & ARRCAMPOS(I) & "..ALM WHERE CODALM NOT IN (SELECT CODALM FROM ALM)", "", False, True)
                ' Same first-wins merge for FAM keyed on CODFAM; ALM and FAM stay local tables,
                ' while the objects below become views.
                Sql("INSERT INTO FAM SELECT * FROM " & ARRCAMPOS(I) & "..FAM WHERE CODFAM NOT IN (SELECT CODFAM FROM FAM)", "", False, True)
            Next

            '1 SACAR CAMPOS COMUNES (HACER UNION ALL ENTRE LAS DISTINTAS BASES DE DATOS)
            UNIONES = "("
            ' Builds one template shared by every view. For databases A and B it yields ((SELECT
            ' CAMPOS FROM A..XXX) UNION ALL (SELECT CAMPOS FROM B..XXX) UNION ALL , where XXX and
            ' CAMPOS are placeholders later replaced with a table name and its column list.
            ' Because Replace substitutes every occurrence, a database name containing XXX or
            ' CAMPOS would be altered too.
            For I = 1 To UBound(ARRCAMPOS)
                'Consigo la cadena de campos.
                UNIONES = UNIONES & "(SELECT CAMPOS FROM " & ARRCAMPOS(I) & "..XXX) UNION ALL "
            Next
            ' Cutting the last 10 characters removes the trailing 'UNION ALL ' and the closing
            ' parenthesis is then added. With no names from index 1 on, UNIONES is just "(" and
            ' the negative length makes Mid throw.
            UNIONES = Mid(UNIONES, 1, Len(UNIONES) - 10) & ")"

            ' Called with False before any object is dropped and again with True after the last
            ' view is created, so the pair encloses all the DROP and CREATE statements.
            Restricciones(False, True, "")

            '2 CREAR LA VIEW RESUMEN PARA M01
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'M01' AND type = 'U') DROP TABLE M01", "", False, True)
            ' An existing object of the target name is removed whether it is a user table (type U)
            ' or a view (type V), so the CREATE VIEW cannot clash with either. The same pair of
            ' drops comes before every view below.
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'M01' AND type = 'V') DROP VIEW M01", "", False, True)

            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..M01 WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            ' Each column adds MAX(COL) AS COL to CAMPOS and COL to CAMPOSC. Names are upper-cased
            ' because Replace compares binary by default, and the patterns below are written in
            ' upper case.
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            ' Strips the trailing ', ' and ','. For columns ANOM01 and ARTM01 alone, CAMPOS
            ' becomes MAX(ANOM01) AS ANOM01, MAX(ARTM01) AS ARTM01 and CAMPOSC becomes
            ' ANOM01,ARTM01.
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            CAMPOS = Replace(CAMPOS, "MAX(ANOM01)", "ANOM01")
            CAMPOS = Replace(CAMPOS, "MAX(ARTM01)", "ARTM01")

            ' Format(I, "00") gives 01 to 12, so the monthly UC, UV, IC and IV columns are summed
            ' across databases while all other columns keep MAX. For example, UV03M01 of 4 in one
            ' database and 6 in another, for the same year and article, gives 10.
            For I = 1 To 12
                CAMPOS = Replace(CAMPOS, "MAX(UC" & Format(I, "00") & "M01)", "SUM(UC" & Format(I, "00") & "M01)")
                CAMPOS = Replace(CAMPOS, "MAX(UV" & Format(I, "00") & "M01)", "SUM(UV" & Format(I, "00") & "M01)")
                CAMPOS = Replace(CAMPOS, "MAX(IC" & Format(I, "00") & "M01)", "SUM(IC" & Format(I, "00") & "M01)")
                CAMPOS = Replace(CAMPOS, "MAX(IV" & Format(I, "00") & "M01)", "SUM(IV" & Format(I, "00") & "M01)")
            Next

            Sql("CREATE VIEW M01 AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "M01"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY ANOM01, ARTM01", "", False, True)

            '3 CREAR LA VIEW RESUMEN PARA M02
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'M02' AND type = 'U') DROP TABLE M02", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'M02' AND type = 'V') DROP VIEW M02", "", False, True)

            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..M02 WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' For M02 the year and CLIM02 are left bare to match its GROUP BY, and only the twelve
            ' IV columns are summed.
            CAMPOS = Replace(CAMPOS, "MAX(ANOM02)", "ANOM02")
            CAMPOS = Replace(CAMPOS, "MAX(CLIM02)", "CLIM02")

            For I = 1 To 12
                CAMPOS = Replace(CAMPOS, "MAX(IV" & Format(I, "00") & "M02)", "SUM(IV" & Format(I, "00") & "M02)")
            Next

            Sql("CREATE VIEW M02 AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "M02"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY ANOM02, CLIM02", "", False, True)

            '4 CREAR LA VIEW RESUMEN PARA M03
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'M03' AND type = 'U') DROP TABLE M03", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'M03' AND type = 'V') DROP VIEW M03", "", False, True)

            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..M03 WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' For M03 the keys are the year and PROM03, and only the twelve IC columns are summed.
            CAMPOS = Replace(CAMPOS, "MAX(ANOM03)", "ANOM03")
            CAMPOS = Replace(CAMPOS, "MAX(PROM03)", "PROM03")

            For I = 1 To 12
                CAMPOS = Replace(CAMPOS, "MAX(IC" & Format(I, "00") & "M03)", "SUM(IC" & Format(I, "00") & "M03)")
            Next

            Sql("CREATE VIEW M03 AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "M03"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY ANOM03, PROM03", "", False, True)

            '5 CREAR LA VIEW RESUMEN PARA PRE
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PRE' AND type = 'U') DROP TABLE PRE", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PRE' AND type = 'V') DROP VIEW PRE", "", False, True)

            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..PRE WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            CAMPOS = Replace(CAMPOS, "MAX(ANOPRE)", "ANOPRE")
            CAMPOS = Replace(CAMPOS, "MAX(CUEPRE)", "CUEPRE")

            ' PRE is keyed on year plus CUEPRE. This loop runs to 14, so suffixes _01 through _14
            ' of the six listed column families are summed, each pattern matching the full
            ' MAX(...) text.
            For I = 1 To 14
                CAMPOS = Replace(CAMPOS, "MAX(PROPRE_" & Format(I, "00") & ")", "SUM(PROPRE_" & Format(I, "00") & ")")
                CAMPOS = Replace(CAMPOS, "MAX(DEOPRE_" & Format(I, "00") & ")", "SUM(DEOPRE_" & Format(I, "00") & ")")
                CAMPOS = Replace(CAMPOS, "MAX(HEOPRE_" & Format(I, "00") & ")", "SUM(HEOPRE_" & Format(I, "00") & ")")
                CAMPOS = Replace(CAMPOS, "MAX(DEPPRE_" & Format(I, "00") & ")", "SUM(DEPPRE_" & Format(I, "00") & ")")
                CAMPOS = Replace(CAMPOS, "MAX(HEPPRE_" & Format(I, "00") & ")", "SUM(HEPPRE_" & Format(I, "00") & ")")
                CAMPOS = Replace(CAMPOS, "MAX(PRPPRE_" & Format(I, "00") & ")", "SUM(PRPPRE_" & Format(I, "00") & ")")
            Next

            Sql("CREATE VIEW PRE AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "PRE"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY ANOPRE, CUEPRE", "", False, True)


            '6 CREAR LA VIEW RESUMEN PARA ART
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'ART' AND type = 'U') DROP TABLE ART", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'ART' AND type = 'V') DROP VIEW ART", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..ART WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' ART is grouped on CODART alone, so an article code found in several databases yields
            ' one row whose other columns hold the highest value among them.
            CAMPOS = Replace(CAMPOS, "MAX(CODART)", "CODART")

            ' When neither text appears anywhere in the raw database list, ENTART and SALART are
            ' summed across databases. Otherwise they keep MAX and show the largest value from a
            ' single database.
            If Not (InStr(NOMBASES, "PROFESA") > 0 Or InStr(NOMBASES, "CELDA") > 0) Then
                CAMPOS = Replace(CAMPOS, "MAX(ENTART)", "SUM(ENTART)")
                CAMPOS = Replace(CAMPOS, "MAX(SALART)", "SUM(SALART)")
            End If

            ' Only the MAX(...) part is rewritten, so the alias AVIART stays. Values longer than
            ' 8000 characters are cut by the cast.
            CAMPOS = Replace(CAMPOS, "MAX(AVIART)", "MAX(CAST(AVIART AS VARCHAR(8000)))")

            ' The CAMPOS pattern includes a trailing comma and the CAMPOSC pattern a leading one,
            ' so IMAART is removed only when it is not the last column in CAMPOS and not the first
            ' in CAMPOSC. Both lists must lose it together, or the union and the select list would
            ' disagree.
            CAMPOS = Replace(CAMPOS, "MAX(IMAART) AS IMAART,", "")
            CAMPOSC = Replace(CAMPOSC, ",IMAART", "")

            ' These text columns are cast to VARCHAR(1000) inside MAX, and longer values are cut.
            ' Each pattern ends in a comma, so a column that comes last in the list is not
            ' rewritten.
            CAMPOS = Replace(CAMPOS, "MAX(DTECART) AS DTECART,", "MAX(CAST (DTECART AS VARCHAR(1000))) AS DTECART,")
            CAMPOS = Replace(CAMPOS, "MAX(FMUART) AS FMUART,", "MAX(CAST (FMUART AS VARCHAR(1000))) AS FMUART,")
            CAMPOS = Replace(CAMPOS, "MAX(WEBDSSART) AS WEBDSSART,", "MAX(CAST (WEBDSSART AS VARCHAR(1000))) AS WEBDSSART,")
            CAMPOS = Replace(CAMPOS, "MAX(WEBDELART) AS WEBDELART,", "MAX(CAST (WEBDELART AS VARCHAR(1000))) AS WEBDELART,")
            CAMPOS = Replace(CAMPOS, "MAX(DTECIART) AS DTECIART,", "MAX(CAST (DTECIART AS VARCHAR(1000))) AS DTECIART,")
            CAMPOS = Replace(CAMPOS, "MAX(DTECFART) AS DTECFART,", "MAX(CAST (DTECFART AS VARCHAR(1000))) AS DTECFART,")
            CAMPOS = Replace(CAMPOS, "MAX(DTECOART) AS DTECOART,", "MAX(CAST (DTECOART AS VARCHAR(1000))) AS DTECOART,")
            CAMPOS = Replace(CAMPOS, "MAX(DTECAART) AS DTECAART,", "MAX(CAST (DTECAART AS VARCHAR(1000))) AS DTECAART,")
            CAMPOS = Replace(CAMPOS, "MAX(DTECTART) AS DTECTART,", "MAX(CAST (DTECTART AS VARCHAR(1000))) AS DTECTART,")

            ' Yields one row per article code over all listed databases.
            Sql("CREATE VIEW ART AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "ART"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY CODART", "", False, True)

            '7 CREAR LA VIEW RESUMEN PARA CLI
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'CLI' AND type = 'U') DROP TABLE CLI", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'CLI' AND type = 'V') DROP VIEW CLI", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..CLI WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            CAMPOS = Replace(CAMPOS, "MAX(AVICLI)", "MAX(CAST(AVICLI AS VARCHAR(8000)))")
            ' Unlike ART, this removal pattern starts with ', ', so it matches whenever IMACLI is
            ' not the first column; CAMPOSC drops it on the same condition.
            CAMPOS = Replace(CAMPOS, ", MAX(IMACLI) AS IMACLI", "")
            CAMPOSC = Replace(CAMPOSC, ",IMACLI", "")

            ' No Replace strips MAX from CODCLI, so the view returns MAX(CODCLI) AS CODCLI, which
            ' equals the group value.
            Sql("CREATE VIEW CLI AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "CLI"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY CODCLI", "", False, True)

            '8 CREAR LA VIEW RESUMEN PARA PRO
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PRO' AND type = 'U') DROP TABLE PRO", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PRO' AND type = 'V') DROP VIEW PRO", "", False, True)

            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..PRO WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' PRO repeats CLI's handling of its notice and image columns.
            CAMPOS = Replace(CAMPOS, "MAX(AVIPRO)", "MAX(CAST(AVIPRO AS VARCHAR(8000)))")
            CAMPOS = Replace(CAMPOS, ", MAX(IMAPRO) AS IMAPRO", "")
            CAMPOSC = Replace(CAMPOSC, ",IMAPRO", "")

            ' As with CLI, the key CODPRO is still wrapped in MAX, which returns the group value
            ' itself.
            Sql("CREATE VIEW PRO AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "PRO"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY CODPRO", "", False, True)

            '9 CREAR LA VIEW RESUMEN PARA MAE
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'MAE' AND type = 'U') DROP TABLE MAE", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'MAE' AND type = 'V') DROP VIEW MAE", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..MAE WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' MAE has no rewrites: every column, including the grouped CLVMAE, is taken through
            ' MAX, giving one row per CLVMAE.
            Sql("CREATE VIEW MAE AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "MAE"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY CLVMAE", "", False, True)

            '10 CREAR LA VIEW RESUMEN PARA PAL
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PAL' AND type = 'U') DROP TABLE PAL", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PAL' AND type = 'V') DROP VIEW PAL", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..PAL WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' Only the PALPAL and ARTPAL pairs are exposed, and DISTINCT turns a pair repeated in
            ' several databases into one row.
            Sql("CREATE VIEW PAL AS SELECT DISTINCT PALPAL, ARTPAL  FROM " & Replace(Replace(UNIONES, "XXX", "PAL"), "CAMPOS", CAMPOSC) & " AS TODO", "", False, True)

            '10 CREAR LA VIEW RESUMEN PARA PCL
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PCL' AND type = 'U') DROP TABLE PCL", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PCL' AND type = 'V') DROP VIEW PCL", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..PCL WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' Same distinct-pair view for PCLPCL and CLIPCL.
            Sql("CREATE VIEW PCL AS SELECT DISTINCT PCLPCL, CLIPCL  FROM " & Replace(Replace(UNIONES, "XXX", "PCL"), "CAMPOS", CAMPOSC) & " AS TODO", "", False, True)

            '11 CREAR LA VIEW RESUMEN PARA PPL
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PPL' AND type = 'U') DROP TABLE PPL", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PPL' AND type = 'V') DROP VIEW PPL", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..PPL WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' Same distinct-pair view for PPLPPL and PROPPL.
            Sql("CREATE VIEW PPL AS SELECT DISTINCT PPLPPL, PROPPL FROM " & Replace(Replace(UNIONES, "XXX", "PPL"), "CAMPOS", CAMPOSC) & " AS TODO", "", False, True)


            '11 CREAR LA VIEW RESUMEN PARA CCO
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'CCO' AND type = 'U') DROP TABLE CCO", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'CCO' AND type = 'V') DROP VIEW CCO", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..CCO WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' CCO is keyed on CODCCO, and OBSCCO is cast to VARCHAR(8000) inside MAX, which cuts
            ' longer values.
            CAMPOS = Replace(CAMPOS, "MAX(CODCCO)", "CODCCO")
            CAMPOS = Replace(CAMPOS, "MAX(OBSCCO)", "MAX(CAST(OBSCCO AS VARCHAR(8000)))")

            Sql("CREATE VIEW CCO AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "CCO"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY CODCCO", "", False, True)

            '11 CREAR LA VIEW RESUMEN PARA DCO
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'DCO' AND type = 'U') DROP TABLE DCO", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'DCO' AND type = 'V') DROP VIEW DCO", "", False, True)

            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..DCO WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            CAMPOS = Replace(CAMPOS, "MAX(CCODCO)", "CCODCO")
            CAMPOS = Replace(CAMPOS, "MAX(FASDCO)", "FASDCO")
            ' The listed amount columns are summed across databases, and any column not named here
            ' keeps MAX.
            CAMPOS = Replace(CAMPOS, "MAX(CPRDCO)", "SUM(CPRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(PPRRDCO)", "SUM(PPRRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(TPRDCO)", "SUM(TPRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(CRRDCO)", "SUM(CRRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(PRRRDCO)", "SUM(PRRRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(TRRDCO)", "SUM(TRRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(CFRDCO)", "SUM(CFRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(PFRRDCO)", "SUM(PFRRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(TFRDCO)", "SUM(TFRDCO)")
            CAMPOS = Replace(CAMPOS, "MAX(PGADCO)", "SUM(PGADCO)")
            ' This pattern includes the alias but no comma, so it applies wherever OBSDCO falls in
            ' the list.
            CAMPOS = Replace(CAMPOS, "MAX(OBSDCO) AS OBSDCO", "MAX(CAST (OBSDCO AS VARCHAR(1000))) AS OBSDCO")

            Sql("CREATE VIEW DCO AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "DCO"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY CCODCO, FASDCO", "", False, True)

            '12 CREAR LA VIEW RESUMEN PARA FAS
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'FAS' AND type = 'U') DROP TABLE FAS", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'FAS' AND type = 'V') DROP VIEW FAS", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..FAS WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' FAS is keyed on CODFAS and all other columns take MAX.
            CAMPOS = Replace(CAMPOS, "MAX(CODFAS)", "CODFAS")

            Sql("CREATE VIEW FAS AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "FAS"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY CODFAS", "", False, True)

            '12 CREAR LA VIEW RESUMEN PARA CAR
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'CAR' AND type = 'U') DROP TABLE CAR", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'CAR' AND type = 'V') DROP VIEW CAR", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..CAR WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                ' Unlike the other tables, CAR columns are only wrapped in parentheses, (COL) AS
                ' COL, with no aggregate.
                CAMPOS = CAMPOS & "(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' Without GROUP BY or DISTINCT, this view returns every row of every listed database,
            ' duplicates included.
            Sql("CREATE VIEW CAR AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "CAR"), "CAMPOS", CAMPOSC) & " AS TODO", "", False, True)

            '12 CREAR LA VIEW RESUMEN PARA CPR
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'CPR' AND type = 'U') DROP TABLE CPR", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'CPR' AND type = 'V') DROP VIEW CPR", "", False, True)


            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..CPR WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                ' CPR is built the same way as CAR, so its view is a plain union of all rows.
                CAMPOS = CAMPOS & "(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            Sql("CREATE VIEW CPR AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "CPR"), "CAMPOS", CAMPOSC) & " AS TODO", "", False, True)

            '13 CREAR LA VIEW RESUMEN PARA PRM
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PRM' AND type = 'U') DROP TABLE PRM", "", False, True)
            Sql("IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PRM' AND type = 'V') DROP VIEW PRM", "", False, True)

            'SACO LOS CAMPOS Y CALCULO LOS CAMPOS A NECESITAR
            DS = Sel("SELECT * FROM " & ARRCAMPOS(1) & "..PRM WHERE 1=0", "", "", False, False, "", "", False)
            CAMPOS = ""
            CAMPOSC = ""
            For I = 0 To DS.Tables(0).Columns.Count - 1
                CAMPOS = CAMPOS & "MAX(" & UCase(DS.Tables(0).Columns(I).ColumnName) & ") AS " & UCase(DS.Tables(0).Columns(I).ColumnName) & ", "
                CAMPOSC = CAMPOSC & UCase(DS.Tables(0).Columns(I).ColumnName) & ","
            Next
            CAMPOS = Mid(CAMPOS, 1, Len(CAMPOS) - 2)
            CAMPOSC = Mid(CAMPOSC, 1, Len(CAMPOSC) - 1)

            ' PRM is keyed on the pair PROPRM and ARTPRM, and no column is summed, so all others
            ' take MAX.
            CAMPOS = Replace(CAMPOS, "MAX(PROPRM)", "PROPRM")
            CAMPOS = Replace(CAMPOS, "MAX(ARTPRM)", "ARTPRM")

            Sql("CREATE VIEW PRM AS SELECT " & CAMPOS & " FROM " & Replace(Replace(UNIONES, "XXX", "PRM"), "CAMPOS", CAMPOSC) & " AS TODO GROUP BY PROPRM,ARTPRM", "", False, True)

            '14 Creo la vista M01 para los ejercicios que ya se han cerrado con la tabla auxiliar M01.
            NOMVISTA = "VI_M01_EJERCICIOS"
            ' NOMVISTA keeps the drop and the create on the same name. Only a view of that name is
            ' dropped, unlike the table-or-view drops above.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NOMVISTA & "' AND TYPE = 'V') DROP VIEW " & NOMVISTA & " ", "", False, True)
            ' Reads the M01 view created above, so it must stay after that step. X holds rows
            ' whose ANOM01 equals DBO.FN_PAR('ANO') minus 1 and Y those equal to it. Joined on
            ' ARTM01, X's monthly UV and IV columns map to 01–12 and Y's to 13–24; for example,
            ' Y.UV03M01 becomes UV15M01. The inner join leaves out articles that have a row in
            ' only one of the two years.
            Sql("CREATE VIEW " & NOMVISTA & " WITH ENCRYPTION AS SELECT X.ARTM01 AS ARTM01 ,X.UV01M01 AS UV01M01, X.UV02M01 AS UV02M01, X.UV03M01 AS UV03M01, X.UV04M01 AS UV04M01, X.UV05M01 AS UV05M01, X.UV06M01 AS UV06M01, X.UV07M01 AS UV07M01, X.UV08M01 AS UV08M01, X.UV09M01 AS UV09M01, X.UV10M01 AS UV10M01, X.UV11M01 AS UV11M01, X.UV12M01 AS UV12M01, Y.UV01M01 AS UV13M01, Y.UV02M01 AS UV14M01, Y.UV03M01 AS UV15M01, Y.UV04M01 AS UV16M01, Y.UV05M01 AS UV17M01, Y.UV06M01 AS UV18M01, Y.UV07M01 AS UV19M01, Y.UV08M01 AS UV20M01, Y.UV09M01 AS UV21M01, Y.UV10M01 AS UV22M01, Y.UV11M01 AS UV23M01, Y.UV12M01 AS UV24M01 ,X.IV01M01 AS IV01M01, X.IV02M01 AS IV02M01, X.IV03M01 AS IV03M01, X.IV04M01 AS IV04M01, X.IV05M01 AS IV05M01, X.IV06M01 AS IV06M01, X.IV07M01 AS IV07M01, X.IV08M01 AS IV08M01, X.IV09M01 AS IV09M01, X.IV10M01 AS IV10M01, X.IV11M01 AS IV11M01, X.IV12M01 AS IV12M01, Y.IV01M01 AS IV13M01, Y.IV02M01 AS IV14M01, Y.IV03M01 AS IV15M01, Y.IV04M01 AS IV16M01, Y.IV05M01 AS IV17M01, Y.IV06M01 AS IV18M01, Y.IV07M01 AS IV19M01, Y.IV08M01 AS IV20M01, Y.IV09M01 AS IV21M01, Y.IV10M01 AS IV22M01, Y.IV11M01 AS IV23M01, Y.IV12M01 AS IV24M01 FROM (SELECT * FROM M01 WHERE ANOM01 = DBO.FN_PAR('ANO')- 1 ) X INNER JOIN (SELECT * FROM M01 WHERE ANOM01 = DBO.FN_PAR('ANO') ) Y ON X.ARTM01 = Y.ARTM01 ", "", False, True)
            ' This second Restricciones call, with True, is reached only after every view above
            ' has been created.
            Restricciones(True, True, "")
        End If
    End Sub

End Module
