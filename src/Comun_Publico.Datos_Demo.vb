Partial Module Comun_Publico


    ''' <summary>
    ''' Wipes and rebuilds demonstration data for the open company. When StrTratar_ttos is "S", the
    ''' order of the steps matters. Tables are emptied first. Then the master tables are written:
    ''' families, warehouses, agents, carriers, zones, operators, users and routes. Articles,
    ''' customers and suppliers follow, with codes continuing from Max_Campo, then cost rows. Last
    ''' come supplier notes, quotes, orders and customer notes, which draw random rows from those
    ''' masters. Later steps read what earlier ones wrote. Moving a block ahead of the data it
    ''' queries can leave a DataSet empty, and a Mod by its row count then raises an exception.
    ''' IdPanta indexes Forms for progress text.
    ''' </summary>
    Public Sub Datos_Demo(ByVal IdPanta As Short)
        ' Scratch index into whichever DataSet is being sampled. Keeping the drawn index in a
        ' variable lets several fields come from one row, such as postal code, town and province.
        Dim intNum As Integer
        ' Created once without a seed and shared by every random choice below, so each run gives
        ' different data. Random.Next returns a non-negative Integer below Integer.MaxValue. Every
        ' Next Mod n therefore lands in 0 to n - 1, and Next as text has at most ten digits.
        Dim ObjRnd As New Random
        ' Every block guarded by StrTratar_ttos = "S" runs only when this holds "S". With "N", the
        ' routine still checks the company and asks for confirmation. It also resets COP1, ensures
        ' the "-" article exists and resets the ADMIN password. It then builds the address list,
        ' calls Datos_Demo_Cpo, rewrites stock minimum and maximum, runs the final counters,
        ' checks and recalculations, and copies UPCART into document lines.
        Dim StrTratar_ttos As String = "N"
        ' Holds the row being built or read: a master record, an article, a customer, a supplier
        ' or a document header. The fabrication step reloads it through Get_Cab rather than
        ' relying on its last value.
        Dim DrTab As DataRow
        ' The line row of the current document. Each line is written with Graba before the next
        ' New_row replaces it.
        Dim DrTabLin As DataRow
        ' Reused for rows that are read back and rewritten: a new PRM row, ARA stock rows, ART
        ' rows getting offers and photos, and CLI rows getting bank data.
        Dim DrTabAnt As DataRow
        ' Iterates the stocked article rows when the cost rows are generated.
        Dim DrTab1 As DataRow
        ' DsTab to DsTab5 are reloaded at the start of each section and hold a different query in
        ' each. DsTab, for example, holds FPA codes in the customer block, all suppliers in the
        ' cost step and suppliers joined with carriers in the note step.
        Dim DsTab As DataSet
        Dim DsTab1 As DataSet
        Dim DsTab2 As DataSet
        Dim DsTab3 As DataSet
        Dim DsTab4 As DataSet
        Dim DsTab5 As DataSet
        ' Changes role the same way: PRM rows from Get_Prm, stock rows, articles with offers and
        ' photos, and GIRO customers.
        Dim DsTabAnt As DataSet
        ' Starts at 0 and is set from NUMCAP on each pass of the supplier note loop, so it names
        ' the last note written. A value of 0 means no note was made.
        Dim mCodCap As Integer
        ' Never assigned in this routine, so Recalcula_Datos_Economicos receives it at its default
        ' False.
        Dim At_Bloqueo As Boolean
        ' Passed to Contador_Acu, Get_Prm, Get_Cab and Guarda_Imagen. It is tested only after
        ' Get_Prm, to decide whether a PRM row has to be created for a line.
        Dim B1 As Boolean
        ' intI to intL drive the four nested loops that combine list pieces in every generator.
        ' intIAux searches for a free shipping address number.
        Dim intI, intJ, intK, intL, intIAux As Integer
        ' Selects the category in the article loop and the customer kind in the customer loop.
        Dim intN As Short
        ' StrVarios1 to StrVarios4 hold the pieces combined into addresses, descriptions and
        ' names. StrVarios5 holds the family codes an article may get. All are read from index 1
        ' up to UBound.
        Dim StrVarios1() As String
        Dim StrVarios2() As String
        Dim StrVarios3() As String
        Dim StrVarios4() As String
        Dim StrVarios5() As String
        ' Paths returned by Busca_Fotos. Like the Get_Campos arrays, they are read from index 1 up
        ' to UBound.
        Dim DsFichero() As String
        ' Running seven-digit code shared by articles, customers and suppliers. It is taken from
        ' Max_Campo at the start of each of those sections and advanced by one per record written.
        Dim StrCodArt As String
        ' Holds a generated tax id for customers and suppliers, and later the chosen photo path.
        Dim StrAux As String
        ' Spliced after WHERE in several SELECTs. Its leading and trailing spaces keep the
        ' concatenated SQL valid whatever surrounds it.
        Dim StrWhereArt As String
        ' Month and year used to build header dates as day/month/year text.
        Dim IntMes As Short
        Dim IntAno As Short

        ' Gives StrVarios5 a value before the article categories each assign their own family
        ' list.
        StrVarios5 = Get_Campos("")

        ' Leaves out the H and M hour and machine articles, the "-" placeholder, codes starting
        ' with Z, PORTES and anything not kept in inventory. The documents, costs, stock limits
        ' and photos below therefore only use generated stocked articles.
        StrWhereArt = " CODART NOT LIKE 'H%' AND CODART NOT LIKE 'M%' AND CODART NOT LIKE 'Z%' AND CODART NOT IN ('PORTES') AND CODART NOT LIKE '-%' AND INVART = 'S' "

        ' Only a company whose directory starts with DEMO may be wiped. Any other company stops
        ' here before anything is touched.
        If Mid(Glo_EmpDir, 1, 4) <> "DEMO" Then
            ' Mid takes up to four characters, so a directory name shorter than four characters
            ' also fails the test and reaches this message.
            MsgBox("Tiene que estar en una empresa llamada DEMO")
            ' Leaves before the cursor, log, triggers or constraints are touched, so nothing needs
            ' restoring on this path.
            Exit Sub
        End If

        ' No permite ejecutar la rutina siguiendo
        ' el resultado de la pregunta.
        If MsgBoxResult.Yes <> MsgBox("AVISO: *** SE BORRARÁN TODOS LOS DATOS DE " + Glo_EmpDir + " *****" + Chr(13) + _
                                      Chr(13) + _
                                      "*** ¿DESEA CONTINUAR? ***", _
                                       MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
            ' Only an explicit Yes goes on. DefaultButton2 makes No the default, so pressing Enter
            ' cancels.
            Exit Sub
        End If

        ' Module-level flag cleared before any database work starts. The routine does not change
        ' it again.
        Depura_Fic = False

        ' Set back to Arrow only at the very end, after the counters, checks and recalculations.
        Cursor.Current = Cursors.WaitCursor

        ' Called with True here and again once the deletes are done, before the inserts start.
        Version7.Reduce_Log_Mdf(True)

        ' Triggers and constraints are switched off before any delete or insert. They are
        ' switched back on at the end of the routine.
        Version7.Triggers(False, "")

        ' Called after Triggers(False). At the end the same two calls are made with True in the
        ' opposite order, constraints first and then triggers.
        Version7.Restricciones(False, False, "")

        ' Runs outside every flag block, before the first delete.
        Datos.Sql("UPDATE PAR SET VALPAR = 0 WHERE CODPAR = 'COP1'")

        ' Every guarded block compares against this local string, which is set once at its
        ' declaration. Nothing in the routine changes it, so all blocks share the same outcome.
        If StrTratar_ttos = "S" Then
            ' In each pair below, lines are deleted before their headers: DES before CES, DRC
            ' before CRC, and so on.
            Datos.Sql("DELETE FROM DES")
            Datos.Sql("DELETE FROM CES")
        End If

        If StrTratar_ttos = "S" Then
            Datos.Sql("DELETE FROM DRC")
            Datos.Sql("DELETE FROM CRC")
        End If

        If StrTratar_ttos = "S" Then
            Datos.Sql("DELETE FROM DPC")
            Datos.Sql("DELETE FROM CPC")
        End If

        ' CAR and COB are cleared in the same block as DFC and CFC. PAG is cleared in the next
        ' block with DFP, CFP and CPR.
        If StrTratar_ttos = "S" Then
            Datos.Sql("DELETE FROM DFC")
            Datos.Sql("DELETE FROM CFC")
            Datos.Sql("DELETE FROM CAR")
            Datos.Sql("DELETE FROM COB")
        End If

        If StrTratar_ttos = "S" Then
            Datos.Sql("DELETE FROM DFP")
            Datos.Sql("DELETE FROM CFP")
            Datos.Sql("DELETE FROM CPR")
            Datos.Sql("DELETE FROM PAG")
        End If

        If StrTratar_ttos = "S" Then
            ' Puts every supplier note into state "P", the state new notes get, before their lines
            ' and headers are deleted.
            Datos.Sql("UPDATE CAP SET ESTCAP = 'P'")
            Datos.Sql("DELETE FROM DAP")
            Datos.Sql("DELETE FROM CAP")
        End If

        If StrTratar_ttos = "S" Then
            Datos.Sql("DELETE FROM DAC")
            Datos.Sql("DELETE FROM CAC")
        End If

        If StrTratar_ttos = "S" Then
            ' Removes every article, including the hour and machine codes that the article block
            ' writes again.
            Datos.Sql("DELETE FROM ART")
        End If

        If StrTratar_ttos = "S" Then
            ' Families are recreated below with codes 1 to 11. That range covers every code named
            ' in the StrVarios5 lists of the article categories.
            Datos.Sql("DELETE FROM FAM")
        End If

        If StrTratar_ttos = "S" Then
            ' Customers 9998 and 9999 survive the wipe, and new customer codes continue after the
            ' highest remaining one.
            Datos.Sql("DELETE FROM CLI WHERE CODCLI NOT IN (9998,9999)")
        End If

        If StrTratar_ttos = "S" Then
            ' Suppliers 9999, 99999 and 999999 survive, so new supplier codes continue after the
            ' highest of them.
            Datos.Sql("DELETE FROM PRO WHERE CODPRO NOT IN (9999, 99999, 999999)")
            ' Every PRM row is removed. The cost step writes one per stocked article, and the
            ' supplier note step adds more when Get_Prm finds none for a pair.
            Datos.Sql("DELETE FROM PRM")
        End If

        ' Runs once the deletes are done, before any row is inserted.
        Version7.Reduce_Log_Mdf(True)

        ' Familias
        If StrTratar_ttos = "S" Then
            ' Every fixed row here follows the same steps: New_row for the table, the field
            ' assignments, then QuitarNulos and Graba on that row. Graba gets no third argument
            ' for these rows. Generated rows below pass "A", and rows read and rewritten pass "S".
            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 1
            DrTab("NOMFAM") = "VARIOS"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 2
            DrTab("NOMFAM") = "MENAJE"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 3
            DrTab("NOMFAM") = "SERIE A"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 4
            DrTab("NOMFAM") = "SERIE B"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 5
            DrTab("NOMFAM") = "MATERIAL CONSTRUCCION"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 6
            DrTab("NOMFAM") = "CON VELCRO"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 7
            DrTab("NOMFAM") = "SIN VELCRO"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 8
            DrTab("NOMFAM") = "REPUESTOS"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 9
            DrTab("NOMFAM") = "FERRETERIA GENERAL"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 10
            DrTab("NOMFAM") = "FONTANERIA"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)

            DrTab = Datos.New_row("FAM")
            DrTab("CODFAM") = 11
            DrTab("NOMFAM") = "PINTURAS"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("FAM", DrTab)
        End If

        ' Tabla : ART
        ' Art¡culos
        If Not Datos.Existe_Art("-") Then
            ' The "-" article is created only when missing, since the ART delete above removes it.
            ' StrWhereArt keeps it out of every generated document.
            Datos.Sql("INSERT INTO ART " & _
                      "(CODART,DESART,LOCART,FAMART,UNMART,UNCART,UNPART,IVAART,LINART,INVART) " & _
                      "VALUES ('-','','*NO BORRAR*',1,1,1,1,'1','T','N')")
        End If

        ' Runs whatever the value of StrTratar_ttos.
        Datos.Sql("UPDATE USU SET PASUSU = 'DEMO' WHERE CODUSU = 'ADMIN'")

        ' Datos varios usados en otros apartados
        Dim StrDireccion(0) As String

        ' These four lists are reassigned later for articles, customers and suppliers, so their
        ' values here only feed StrDireccion.
        StrVarios1 = Get_Campos("AVDA.|C/|GRAN VIA|PLAZA|URB.|POL.")

        StrVarios2 = Get_Campos("AMERICA|COLON|VALENCIA|ALICANTE|CASTELLON|GERMANIAS|" & _
                                "ARAGON|EUROPA|CUENCA|HORNO|MAYOR|CALVARIO|DENIA|SAN JAIME|DR. FLEMING")

        StrVarios3 = Get_Campos("20|52|9|S/N|3|15|25|1|22")

        StrVarios4 = Get_Campos("|3 BAJO|4º B|2º DCHA.|1º IZDA.|TORRE B")

        ' The list holds one address per combination: 6 × 15 × 9 × 6 = 4860 entries. The first
        ' floor piece is empty, so some addresses have no floor and end in a space.
        For intI = 1 To UBound(StrVarios1)
            For intJ = 1 To UBound(StrVarios2)
                For intK = 1 To UBound(StrVarios3)
                    For intL = 1 To UBound(StrVarios4)

                        ' Element 0 stays empty. Readers pick indexes 1 to UBound, so it is never
                        ' chosen.
                        ReDim Preserve StrDireccion(UBound(StrDireccion) + 1)

                        ' Pieces are joined with single spaces in list order. Example: C/, COLON,
                        ' 9 and 4º B give "C/ COLON 9 4º B".
                        StrDireccion(UBound(StrDireccion)) = StrVarios1(intI) + " " + _
                                                             StrVarios2(intJ) + " " + _
                                                             StrVarios3(intK) + " " + _
                                                             StrVarios4(intL)

                        ' IdPanta 0 means there is no progress window. Otherwise the message is
                        ' updated and DoEvents lets the window repaint, which also handles any
                        ' other pending input during the run.
                        If IdPanta <> 0 Then
                            ' The progress text repeats the address just built.
                            Forms(IdPanta).Panta.Msg1.Text = "Direcciones " + _
                                                             StrVarios1(intI) + " " + _
                                                             StrVarios2(intJ) + " " + _
                                                             StrVarios3(intK) + " " + _
                                                             StrVarios4(intL)
                            Application.DoEvents()
                        End If

                    Next
                Next
            Next
        Next

        ' Shown before Datos_Demo_Cpo, which runs whatever the flag and gets no further progress
        ' text from this routine.
        If IdPanta <> 0 Then
            Forms(IdPanta).Panta.Msg1.Text = "Datos varios"
            Application.DoEvents()
        End If

        ' Runs before the customer and supplier blocks, which read five-character codes from CPO.
        Datos_Demo_Cpo()

        If StrTratar_ttos = "S" Then
            ' ALM is not among the tables cleared above, and neither are AGE, ENV, ZON, OPE, USU
            ' and RUT. These inserts therefore go into whatever rows those tables already hold.
            DrTab = Datos.New_row("ALM")
            DrTab("CODALM") = 1
            DrTab("NOMALM") = "VALENCIA"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ALM", DrTab)

            DrTab = Datos.New_row("ALM")
            ' Codes 2 and 3 are the warehouses that document lines below switch to at random, so
            ' both must exist.
            DrTab("CODALM") = 3
            DrTab("NOMALM") = "ALICANTE"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ALM", DrTab)

            DrTab = Datos.New_row("ALM")
            DrTab("CODALM") = 2
            DrTab("NOMALM") = "CASTELLON"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ALM", DrTab)
        End If

        If StrTratar_ttos = "S" Then
            ' Only codes 2 to 4 are written here. Customers later draw AGECLI from every AGE row
            ' present, whatever its code.
            DrTab = Datos.New_row("AGE")
            DrTab("CODAGE") = 2
            DrTab("NOMAGE") = "FERNANDO SANCHEZ"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("AGE", DrTab)

            DrTab = Datos.New_row("AGE")
            DrTab("CODAGE") = 3
            DrTab("NOMAGE") = "JULIAN PEREZ"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("AGE", DrTab)

            DrTab = Datos.New_row("AGE")
            DrTab("CODAGE") = 4
            DrTab("NOMAGE") = "MARTA LOPEZ"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("AGE", DrTab)
        End If

        If StrTratar_ttos = "S" Then
            ' Customers draw ENVCLI from the ENV rows with a non-empty code, and these five
            ' qualify.
            DrTab = Datos.New_row("ENV")
            DrTab("CODENV") = 2
            DrTab("NOMENV") = "AZKAR"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ENV", DrTab)

            DrTab = Datos.New_row("ENV")
            DrTab("CODENV") = 3
            DrTab("NOMENV") = "LA MURCIANA"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ENV", DrTab)

            DrTab = Datos.New_row("ENV")
            DrTab("CODENV") = 4
            DrTab("NOMENV") = "TOLOSA Y PARDO"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ENV", DrTab)

            DrTab = Datos.New_row("ENV")
            DrTab("CODENV") = 5
            DrTab("NOMENV") = "FURGON (JAVIER)"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ENV", DrTab)

            DrTab = Datos.New_row("ENV")
            DrTab("CODENV") = 6
            DrTab("NOMENV") = "FURGON (PEDRO)"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ENV", DrTab)
        End If

        If StrTratar_ttos = "S" Then
            ' Customers take TIPCLI from the first column of a random ZON row, so any of these
            ' four zones can be chosen.
            DrTab = Datos.New_row("ZON")
            DrTab("CODZON") = 1
            DrTab("NOMZON") = "MAYORISTA"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ZON", DrTab)

            DrTab = Datos.New_row("ZON")
            DrTab("CODZON") = 2
            DrTab("NOMZON") = "DETALLE"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ZON", DrTab)

            DrTab = Datos.New_row("ZON")
            DrTab("CODZON") = 3
            DrTab("NOMZON") = "DISTRIBUCION"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ZON", DrTab)

            DrTab = Datos.New_row("ZON")
            DrTab("CODZON") = 4
            DrTab("NOMZON") = "INSTALADOR"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ZON", DrTab)
        End If

        If StrTratar_ttos = "S" Then
            ' All six operators share the same hour fields and the FEAOPE value from
            ' Dato_Especial("!HOY"). Only code and name differ between them.
            DrTab = Datos.New_row("OPE")
            DrTab("CODOPE") = 1
            DrTab("NOMOPE") = "LUIS"
            DrTab("FEAOPE") = Version7.Dato_Especial("!HOY")
            DrTab("HOEOPE") = 8
            DrTab("HOFOPE") = 17
            DrTab("HIALOPE") = 9.3
            DrTab("HFALOPE") = 10
            DrTab("HICOOPE") = 14
            DrTab("HFCOOPE") = 15
            Version7.QuitarNulos(DrTab)
            Datos.Graba("OPE", DrTab)

            DrTab = Datos.New_row("OPE")
            DrTab("CODOPE") = 2
            DrTab("NOMOPE") = "DAVID"
            DrTab("FEAOPE") = Version7.Dato_Especial("!HOY")
            DrTab("HOEOPE") = 8
            DrTab("HOFOPE") = 17
            DrTab("HIALOPE") = 9.3
            DrTab("HFALOPE") = 10
            DrTab("HICOOPE") = 14
            DrTab("HFCOOPE") = 15
            Version7.QuitarNulos(DrTab)
            Datos.Graba("OPE", DrTab)

            DrTab = Datos.New_row("OPE")
            DrTab("CODOPE") = 3
            DrTab("NOMOPE") = "ANA"
            DrTab("FEAOPE") = Version7.Dato_Especial("!HOY")
            DrTab("HOEOPE") = 8
            DrTab("HOFOPE") = 17
            DrTab("HIALOPE") = 9.3
            DrTab("HFALOPE") = 10
            DrTab("HICOOPE") = 14
            DrTab("HFCOOPE") = 15
            Version7.QuitarNulos(DrTab)
            Datos.Graba("OPE", DrTab)

            DrTab = Datos.New_row("OPE")
            DrTab("CODOPE") = 4
            DrTab("NOMOPE") = "VERONICA"
            DrTab("FEAOPE") = Version7.Dato_Especial("!HOY")
            DrTab("HOEOPE") = 8
            DrTab("HOFOPE") = 17
            DrTab("HIALOPE") = 9.3
            DrTab("HFALOPE") = 10
            DrTab("HICOOPE") = 14
            DrTab("HFCOOPE") = 15
            Version7.QuitarNulos(DrTab)
            Datos.Graba("OPE", DrTab)

            DrTab = Datos.New_row("OPE")
            DrTab("CODOPE") = 5
            DrTab("NOMOPE") = "ANDREA"
            DrTab("FEAOPE") = Version7.Dato_Especial("!HOY")
            DrTab("HOEOPE") = 8
            DrTab("HOFOPE") = 17
            DrTab("HIALOPE") = 9.3
            DrTab("HFALOPE") = 10
            DrTab("HICOOPE") = 14
            DrTab("HFCOOPE") = 15
            Version7.QuitarNulos(DrTab)
            Datos.Graba("OPE", DrTab)

            DrTab = Datos.New_row("OPE")
            DrTab("CODOPE") = 6
            DrTab("NOMOPE") = "ESTEBAN"
            DrTab("FEAOPE") = Version7.Dato_Especial("!HOY")
            DrTab("HOEOPE") = 8
            DrTab("HOFOPE") = 17
            DrTab("HIALOPE") = 9.3
            DrTab("HFALOPE") = 10
            DrTab("HICOOPE") = 14
            DrTab("HFCOOPE") = 15
            Version7.QuitarNulos(DrTab)
            Datos.Graba("OPE", DrTab)

            ' Only prices still at 0 are filled, so rates already set are kept.
            Datos.Sql("UPDATE OPEC " & _
                      "SET PREOPEC = 9 " & _
                      "WHERE CLVOPEC = 'D' AND PREOPEC = 0")

            Datos.Sql("UPDATE OPEC " & _
                      "SET PREOPEC = 6 " & _
                      "WHERE CLVOPEC = 'H' AND PREOPEC = 0")

            Datos.Sql("UPDATE OPEC " & _
                      "SET PREOPEC = 12 " & _
                      "WHERE CLVOPEC = 'HD' AND PREOPEC = 0")

            Datos.Sql("UPDATE OPEC " & _
                      "SET PREOPEC = 9 " & _
                      "WHERE CLVOPEC = 'HE' AND PREOPEC = 0")

            Datos.Sql("UPDATE OPEC " & _
                      "SET PREOPEC = 10 " & _
                      "WHERE CLVOPEC = 'HS' AND PREOPEC = 0")

            Datos.Sql("UPDATE OPEC " & _
                      "SET PREOPEC = 0.30 " & _
                      "WHERE CLVOPEC = 'K' AND PREOPEC = 0")

            ' Runs after the operators and their OPEC rates are set, for the year held in
            ' Par("ANO").
            Version7.Genera_Cal(Par("ANO"), "S")
        End If

        If StrTratar_ttos = "S" Then
            ' PASUSU copies CODUSU, so each of these users has its own code as password. CAJUSU is
            ' 1 for codes 1 to 3 and 2 for codes 4 to 6. Document blocks pick EMP fields only from
            ' numeric user codes, so these six users supply them and ADMIN does not.
            DrTab = Datos.New_row("USU")
            DrTab("CODUSU") = 1
            DrTab("NOMUSU") = "LUIS"
            DrTab("PASUSU") = DrTab("CODUSU")
            DrTab("CAJUSU") = 1
            Version7.QuitarNulos(DrTab)
            Datos.Graba("USU", DrTab)

            DrTab = Datos.New_row("USU")
            DrTab("CODUSU") = 2
            DrTab("NOMUSU") = "DAVID"
            DrTab("PASUSU") = DrTab("CODUSU")
            DrTab("CAJUSU") = 1
            Version7.QuitarNulos(DrTab)
            Datos.Graba("USU", DrTab)

            DrTab = Datos.New_row("USU")
            DrTab("CODUSU") = 3
            DrTab("NOMUSU") = "ANA"
            DrTab("PASUSU") = DrTab("CODUSU")
            DrTab("CAJUSU") = 1
            Version7.QuitarNulos(DrTab)
            Datos.Graba("USU", DrTab)

            DrTab = Datos.New_row("USU")
            DrTab("CODUSU") = 4
            ' Assigning PASUSU before NOMUSU here changes nothing. PASUSU still copies CODUSU,
            ' which is already set.
            DrTab("PASUSU") = DrTab("CODUSU")
            DrTab("NOMUSU") = "VERONICA"
            DrTab("CAJUSU") = 2
            Version7.QuitarNulos(DrTab)
            Datos.Graba("USU", DrTab)

            DrTab = Datos.New_row("USU")
            DrTab("CODUSU") = 5
            DrTab("NOMUSU") = "ANDREA"
            DrTab("PASUSU") = DrTab("CODUSU")
            DrTab("CAJUSU") = 2
            Version7.QuitarNulos(DrTab)
            Datos.Graba("USU", DrTab)

            DrTab = Datos.New_row("USU")
            DrTab("CODUSU") = 6
            DrTab("NOMUSU") = "ESTEBAN"
            DrTab("PASUSU") = DrTab("CODUSU")
            DrTab("CAJUSU") = 2
            Version7.QuitarNulos(DrTab)
            Datos.Graba("USU", DrTab)
        End If

        If StrTratar_ttos = "S" Then
            ' RUTCLI is drawn from every RUT row, so all four routes can be chosen.
            DrTab = Datos.New_row("RUT")
            DrTab("CODRUT") = 1
            DrTab("NOMRUT") = "NORTE"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("RUT", DrTab)

            DrTab = Datos.New_row("RUT")
            DrTab("CODRUT") = 2
            DrTab("NOMRUT") = "SUR"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("RUT", DrTab)

            DrTab = Datos.New_row("RUT")
            DrTab("CODRUT") = 3
            DrTab("NOMRUT") = "ESTE"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("RUT", DrTab)

            DrTab = Datos.New_row("RUT")
            DrTab("CODRUT") = 4
            DrTab("NOMRUT") = "OESTE"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("RUT", DrTab)
        End If

        ' Art¡culos  NO__tienen formatos (solo una cifra y dos decimales)
        If StrTratar_ttos = "S" Then
            ' H and M articles have INVART "N" and are excluded by StrWhereArt, so they never
            ' appear in the generated documents or stock.
            DrTab = Datos.New_row("ART")
            ' Unlike the generated articles, these rows skip Valores_Defecto_Fic. They set only
            ' code, description, UPCART, PV1ART and INVART.
            DrTab("CODART") = "H01"
            DrTab("DESART") = "HORAS FABRICA"
            DrTab("UPCART") = "8"
            DrTab("PV1ART") = "10"
            DrTab("INVART") = "N"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ART", DrTab)

            DrTab = Datos.New_row("ART")
            DrTab("CODART") = "H02"
            DrTab("DESART") = "HORAS TALLER"
            DrTab("UPCART") = "7"
            DrTab("PV1ART") = "10"
            DrTab("INVART") = "N"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ART", DrTab)

            DrTab = Datos.New_row("ART")
            DrTab("CODART") = "H03"
            DrTab("DESART") = "HORAS ACABADO"
            DrTab("UPCART") = "7"
            DrTab("PV1ART") = "10"
            DrTab("INVART") = "N"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ART", DrTab)

            DrTab = Datos.New_row("ART")
            DrTab("CODART") = "H04"
            DrTab("DESART") = "HORAS EMBALAJE"
            DrTab("UPCART") = "7"
            DrTab("PV1ART") = "10"
            DrTab("INVART") = "N"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ART", DrTab)

            DrTab = Datos.New_row("ART")
            DrTab("CODART") = "M01"
            DrTab("DESART") = "MAQUINA CORTAR"
            DrTab("UPCART") = "4"
            DrTab("PV1ART") = "8"
            DrTab("INVART") = "N"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ART", DrTab)

            DrTab = Datos.New_row("ART")
            DrTab("CODART") = "M02"
            DrTab("DESART") = "MAQUINA TALADRAR"
            DrTab("UPCART") = "5"
            DrTab("PV1ART") = "10"
            DrTab("INVART") = "N"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ART", DrTab)

            DrTab = Datos.New_row("ART")
            DrTab("CODART") = "M03"
            DrTab("DESART") = "MAQUINA PULIR"
            DrTab("UPCART") = "6"
            DrTab("PV1ART") = "12"
            DrTab("INVART") = "N"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ART", DrTab)

            DrTab = Datos.New_row("ART")
            DrTab("CODART") = "M04"
            DrTab("DESART") = "MAQUINA EMBALAR"
            DrTab("UPCART") = "6"
            DrTab("PV1ART") = "12"
            DrTab("INVART") = "N"
            Version7.QuitarNulos(DrTab)
            Datos.Graba("ART", DrTab)

            ' Only numeric seven-character codes count here, so H01 to M04 and "-" do not move the
            ' start of the numbering.
            StrCodArt = Datos.Max_Campo("ART",
                                        "CODART",
                                        "ISNUMERIC(CODART) = 1 AND LEN(CODART) = 7")

            ' Each of the 25 categories creates one article per combination of its four lists.
            ' Example: case 5 gives 2 × 4 × 6 × 5 = 240 articles.
            For intN = 1 To 25

                ' Each case replaces all five lists. Cases that need fewer pieces pass an empty
                ' string to Get_Campos for the positions they leave blank.
                Select Case intN

                    Case 1
                        ' Cacharro cocina
                        StrVarios1 = Get_Campos("CAFETERA|CAZO|OLLA|PAELLA|TETERA|CACEROLA|" & _
                                                "FLANERA|MOLDE MAGDALENA")
                        StrVarios2 = Get_Campos("INOXIDABLE|CON ESMALTE")
                        StrVarios3 = Get_Campos("12|14|16|18")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1|2")

                    ' Six garments, six colours, five sizes and four fabrics give 6 × 6 × 5 × 4 =
                    ' 720 articles, each with family 3 or 4.
                    Case 2
                        ' Confecci¢n
                        StrVarios1 = Get_Campos("CHAQUETA|FALDA|PANTALON|TOP|TRAJE SEÑORA|TRAJE CABALLERO")
                        StrVarios2 = Get_Campos("TEJA|PISTACHO|AZUL-BLANCO|AZUL-TURQUESA|SALMON|MARRON-AMARILLO")
                        StrVarios3 = Get_Campos("T.40|T.42|T.44|T.48|T.50")
                        StrVarios4 = Get_Campos("ALGODON|VISCOSA|HILO|LINO")
                        StrVarios5 = Get_Campos("3|4")

                    Case 3
                        ' Material de obra (UNICOS)
                        StrVarios1 = Get_Campos("BLOQUE HORMIGON|BALDOSA|ADOQUIN|" & _
                                                "BORDILLO|BOVEDILLA|ZUNCHO")
                        StrVarios2 = Get_Campos("12X|15X|19X|20X")
                        StrVarios3 = Get_Campos("19|20|25")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1|5")

                    ' 4 × 3 × 3 × 2 = 72 articles, each with family 1, 6 or 7.
                    Case 4
                        ' Accesorios de deporte
                        StrVarios1 = Get_Campos("FAJA LUMBAR|FAJA SACROLUMBAR|MUÑEQUERA|TOBILLERA")
                        StrVarios2 = Get_Campos("LATEX|ALGODON|NEOPRENO")
                        StrVarios3 = Get_Campos("T/S|T/M|T/L")
                        StrVarios4 = Get_Campos("BEIG|BLANCO")
                        StrVarios5 = Get_Campos("1|6|7")

                    Case 5
                        ' Ferreteria
                        StrVarios1 = Get_Campos("TORNILLO|TUERCA")
                        StrVarios2 = Get_Campos("DOBLE ROSCA|HEXAGONAL|C/ROSCA|C/TUERCA")
                        StrVarios3 = Get_Campos("10|12|14|16|20|24")
                        StrVarios4 = Get_Campos("X80|X90|X100|X120|X150")
                        StrVarios5 = Get_Campos("1|8|9")

                    Case 6
                        ' Fontaneria
                        StrVarios1 = Get_Campos("CODO 30º|CODO 45º|CODO 60º|CODO 90º|TUBO")
                        StrVarios2 = Get_Campos("INOX.|ALUMINIO|PVC|FUNDICION|COBRE")
                        StrVarios3 = Get_Campos("FLEXIBLE|RIGIDO")
                        StrVarios4 = Get_Campos("80|90|100|120|150")
                        StrVarios5 = Get_Campos("1|8|9|10")

                    ' 3 × 3 × 2 × 4 = 72 articles, each with family 1, 8 or 9.
                    Case 7
                        ' Maquinaria
                        StrVarios1 = Get_Campos("TALADRO|SIERRA CALAR|LIJADORA")
                        StrVarios2 = Get_Campos("BOSCH|B&D|CASALS")
                        StrVarios3 = Get_Campos("MADERA|HIERRO")
                        StrVarios4 = Get_Campos("500W|550W|730W|600W")
                        StrVarios5 = Get_Campos("1|8|9")

                    ' A single first piece, so every description in this category starts with
                    ' PINTURA. 1 × 7 × 6 × 5 = 210 articles, with family 1, 8 or 11.
                    Case 8
                        ' Pinturas
                        StrVarios1 = Get_Campos("PINTURA")
                        StrVarios2 = Get_Campos("ANTIHUMEDAD|METALIZADA|EXTERIOR|" & _
                                                "INTERIOR|ANTIOXIDO|PLASTICA|LAVABLE")
                        StrVarios3 = Get_Campos("VERDE|BLANCA|AMARILLA|AZUL|ROJA|BEIG")
                        StrVarios4 = Get_Campos("250ML|750ML|5L|15L|20L")
                        StrVarios5 = Get_Campos("1|8|11")

                    ' 8 × 5 × 3 × 3 = 360 articles. The family list holds only 1, so FAMART is
                    ' always 1 here.
                    Case 9
                        ' Pescaderia salida peso
                        StrVarios1 = Get_Campos("ATUN|CABALLA|ANCHOA|BACALAO|" & _
                                                "MERLUZA|SALMON|ANGUILA|ARENQUE")
                        StrVarios2 = Get_Campos("SALAZON|AHUMADO|ACEITE|" & _
                                                "FRESCO|CONGELADO")
                        StrVarios3 = Get_Campos("DE 1ª|DE 2ª|DE 3ª")
                        StrVarios4 = Get_Campos("500GR|750GR|1KG")
                        StrVarios5 = Get_Campos("1")

                    ' 10 × 4 × 9 × 5 = 1800 articles, the largest category, all with family 1.
                    Case 10
                        ' Hogar: textil
                        StrVarios1 = Get_Campos("ALMOHADA|BAJERA|ENCIMERA|EDREDON|" & _
                                                "COJIN|COLCHA|FUNDA COLCHON|FUNDA NORDICA|" & _
                                                "JUEGO 4 PCS|JUEGO 2PCS")
                        StrVarios2 = Get_Campos("ALGODON|POLIESTER|50%ALG.50%POL.|" & _
                                                "FRANELA")
                        StrVarios3 = Get_Campos("AMARILLO|AZUL|SALMON|GRANATE|VERDE|" & _
                                                "ROSA|BEIG|BLANCO|NARANJA")
                        StrVarios4 = Get_Campos("80|90|135|150|200")
                        StrVarios5 = Get_Campos("1")

                    Case 11
                        ' Quesos y Embutidos
                        StrVarios1 = Get_Campos("QUESO CURADO|QUESO SEMICURADO|QUESO TIERNO|QUESO FRESCO|" & _
                                                "QUESO EMMENTAL|BACON|CHOPPED PAVO|CHOPPED PORK|" & _
                                                "CHORIZO BELLOTA|CHORIZO EXTRA|CHORIZO IBERICO|" & _
                                                "JAMON COCIDO|JAMON CURADO|JAMON IBERICO|" & _
                                                "LOMO EMBUCHADO|LOMO IBERICO|MORTADELA|" & _
                                                "SALCHICHON")
                        StrVarios2 = Get_Campos("LONCHAS|PIEZA")
                        StrVarios3 = Get_Campos("200GR|500GR|1KG")
                        StrVarios4 = Get_Campos("LIGHT|SIN SAL|NORMAL")
                        StrVarios5 = Get_Campos("1")

                    Case 12
                        ' Escritorio
                        StrVarios1 = Get_Campos("ARCHIVADOR|BLOC|CARPETA 2 ANILLAS|" & _
                                                "CARPETA 4 ANILLAS|CARPETA FUELLE|CUADERNO|" & _
                                                "LIBRETA|NOTE BOOK")
                        StrVarios2 = Get_Campos("A4|A5|A6|A7")
                        StrVarios3 = Get_Campos("50 H|100 H|140 H|200 H")
                        StrVarios4 = Get_Campos("CARTON|AGATHA|JORDI LABANDA|MICRO|" & _
                                                "MARISCAL|MINNIE")
                        StrVarios5 = Get_Campos("1")

                    ' The family list holds only 9, so every article of this category gets family
                    ' 9.
                    Case 13
                        ' Tiradores
                        StrVarios1 = Get_Campos("TIRADOR")
                        StrVarios2 = Get_Campos("LATON|ALUMINIO MATE|ALUMINIO BRILLO|" & _
                                                "NIQUEL MATE|NIQUEL BRILLO|CUERO|CROMO|" & _
                                                "ORO BRILLO|ORO MATE|BLANCO|GRIS|NEGRO|" & _
                                                "ROBLE LACADO|NOGAL LACADO|PINO LACADO|" & _
                                                "BRONCE|FORJA")
                        StrVarios3 = Get_Campos("001/064MM|001/096MM|001/128MM|" & _
                                                "004/064MM|004/096MM|004/128MM|" & _
                                                "009/064MM|009/096MM|009/128MM|" & _
                                                "102/064MM|102/096MM|102/128MM|" & _
                                                "111/064MM|111/096MM|111/128MM")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("9")

                    Case 14
                        ' Aceitunas
                        StrVarios1 = Get_Campos("ALCAPARRAS|BERENJENA|CEBOLLA|GORDAL|" & _
                                "ACEITUNA RELLENA|ACEITUNA NEGRA|ACEITUNA PARTIDA|" & _
                                "ACEITUNA SIN HUESO|MANZANILLA|PEPINILLO|TAPERA|" & _
                                "BANDERILLAS|VARIANTES")
                        StrVarios2 = Get_Campos("EXTRA|CON ALIÑO|GUINDILLA")
                        StrVarios3 = Get_Campos("LATA|CUBO|200GR|500GR|1KG|GRANEL")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1")

                    Case 15
                        ' Audio y Video
                        StrVarios1 = Get_Campos("ACCESORIO DE VIDEO|MANDO A DISTANCIA|" & _
                                                "ANTENA TELESCOPICA|CABEZAL VIDEO|" & _
                                                "ENGRANAJE DE VIDEO|FIELTRO FRENO VIDEO|" & _
                                                "JUEGO CORREAS|MOTOR VIDEO|" & _
                                                "MOTOR REBOBINADO|LECTOR LASER DISC|" & _
                                                "TRANSFORMADOR DE LINEAS|ALTAVOZ|" & _
                                                "AURICULARES|FUENTE DE ALIMENTACION")
                        StrVarios2 = Get_Campos("MITSUBISHI|SHARP|FUNAI|JVC|FISHER|" & _
                                                "HITACHI|AKAI|GOLDSTAR|PANASONIC|PHILIPS|" & _
                                                "SAMSUNG|SANYO|SONY|TOSHIBA|GRUNDIG")
                        StrVarios3 = Get_Campos("")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1|8|9")

                    Case 16
                        ' Calzado
                        StrVarios1 = Get_Campos("ZAPATO NOCHE|ZAPATILLA DE DEPORTE|" & _
                                                "SANDALIA|ZAPATILLA IR POR CASA|" & _
                                                "CHANCLA DE BAÑO|ZAPATO CABALLERO|" & _
                                                "BOTAS")
                        StrVarios2 = Get_Campos("PLATEADO|DORADO|NEGRO|AZUL|BLANCO|" & _
                                                "ROJO|MARRON|AMARILLO|PIEL")
                        StrVarios3 = Get_Campos("T.36|T.37|T.38|T.39|T.40")
                        StrVarios4 = Get_Campos("TACON ALTO|TACON MEDIO|TACON BAJO|" & _
                                                "SIN TACON")
                        StrVarios5 = Get_Campos("1")

                    Case 17
                        ' Bove: baño y cocina
                        StrVarios1 = Get_Campos("PORTARROLLOS|TOALLERO GRANDE|" & _
                                                "TOALLERO MEDIANO|TOALLERO PEQUEÑO|" & _
                                                "APLIQUE VASO|ESPEJO|ESCOBILLERO|" & _
                                                "BANDEJA JABON|SURTIDOR JABON")
                        StrVarios2 = Get_Campos("BLANCO|AZUL|NEGRO|TRANSPARENTE|DORADO|VERDE")
                        StrVarios3 = Get_Campos("CRISTAL|PLASTICO|ACERO INOX. BRILLO|ACERO INOX. MATE|MADERA")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1")

                    Case 18
                        ' Mueble: sillones
                        StrVarios1 = Get_Campos("SILLA|SILLON|SOFA 2 PLAZAS|" & _
                                                "SOFA 3 PLAZAS|SOFA CAMA|SILLON RELAX")
                        StrVarios2 = Get_Campos("AZUL|NEGRO|BLANCO|CRUDO|VERDE|" & _
                                                "SALMON|GRANATE|CHOCOLATE")
                        StrVarios3 = Get_Campos("CUERO|ALGODON|TERCIOPELO|" & _
                                                "POLIPIEL|ANTIMANCHAS")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1")

                    ' 5 × 7 × 6 × 5 = 1050 articles, all with family 1.
                    Case 19
                        ' Traje baño y playa
                        StrVarios1 = Get_Campos("BAÑADOR DEPORTE SEÑORA|TRAJE BUZO|BAÑADOR DEPORTE CABALLERO|" & _
                                                "TRAJE BAÑO SEÑORA |TRAJE BAÑO CABALLERO")
                        StrVarios2 = Get_Campos("ESTANPADO|LISO|RAYAS HORIZONTALES|" & _
                                                "RAYAS VERTICALES|CUADROS|" & _
                                                "FLORES|LUNARES")
                        StrVarios3 = Get_Campos("T.40|T.42|T.44|T.46|T.48|T.50")
                        StrVarios4 = Get_Campos("AZUL|ROJO|AMARILLO|VERDE|TURQUESA")
                        StrVarios5 = Get_Campos("1")

                    Case 20
                        ' Mueble: mesas
                        StrVarios1 = Get_Campos("MESA SALON|MESA COCINA|MESA SOFA|" & _
                                                "MESITA TELEFONO|MESITA NOCHE|MESA ESTUDIO|" & _
                                                "MESA DESPACHO|ESCRITORIO JOVEN|MESA AUXILIAR PLEGABLE|" & _
                                                "MESA TERRAZA")
                        StrVarios2 = Get_Campos("NOGAL|PINO|ROBLE|TEKA|BLANCO ENVEJECIDO|NATURAL")
                        StrVarios3 = Get_Campos("REF.52|REF.45|REF.50|REF.48")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1")

                    ' 16 × 3 × 4 × 4 = 768 articles, all with family 1.
                    Case 21
                        ' Bebidas
                        StrVarios1 = Get_Campos("COCA-COLA|FANTA NARANJA|FANTA LIMON|NESTEA|" & _
                                                "PEPSI-COLA|AQUARIUS|TRINARANJUS|" & _
                                                "ZUMO DE  POMELO|ZUMO DE MANZANA|" & _
                                                "ZUMO DE TOMATE|ZUMO DE NARANJA|" & _
                                                "ZUMO DE PIÑA|ZUMO DE MELOCOTON|" & _
                                                "ZUMO TROPICAL|ZUMO DE FRUTAS DEL BOSQUE|" & _
                                                "ZUMO DE UVA")
                        StrVarios2 = Get_Campos("LIGHT|BAJO EN CALORIAS|NORMAL")
                        StrVarios3 = Get_Campos("33CL.|1 L.|1.5 L.|2 L.")
                        StrVarios4 = Get_Campos("INDIVIDUAL|PAKC 6 UDS.|PACK 12 UDS.|PACK 24 UDS.")
                        StrVarios5 = Get_Campos("1")

                    ' 4 × 12 × 7 × 4 = 1344 articles, all with family 1.
                    Case 22
                        ' Vehiculos: automoviles
                        StrVarios1 = Get_Campos("MONOVOLUMEN|FURGONETA|" & _
                                                "DEPORTIVO|TURISMO")
                        StrVarios2 = Get_Campos("SEAT|RENAULT|PEUGEOT|" & _
                                                "FORD|TOYOTA|KIA|" & _
                                                "FIAT|MERCEDES|NISSAN|BMW|AUDI|HYUNDAI")
                        StrVarios3 = Get_Campos("AZUL|NEGRO|BLANCO|ROJO|" & _
                                                "GRIS PLATA|VERDE BOTELLA|GRIS OSCURO")
                        StrVarios4 = Get_Campos("1.8 GTI|2.0 TDI|1.6 GASOLINA|2.0 GASOLINA")
                        StrVarios5 = Get_Campos("1")

                    Case 23
                        ' Vehiculos: neumaticos
                        StrVarios1 = Get_Campos("RUEDA CAMION|RUEDA TURISMO|RUEDA DEPORTIVO|" & _
                                                "RUEDA FURGONETA|RUEDA MOTOCICLETA|" & _
                                                "RUEDA CICLOMOTOR|RUEDA BICICLETA")
                        StrVarios2 = Get_Campos("BRIDGESTONE|GOODYEAR|PIRELLI|MICHELIN|" & _
                                                "DUNLOP|FIRESTONE")
                        StrVarios3 = Get_Campos("167X4|180X4|210X4|250X4")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1")

                    Case 24
                        ' Loza
                        StrVarios1 = Get_Campos("ENSALADERA|PLATO POSTRE|PLATO LLANO|" & _
                                                "PLATO HONDO|PLATO CAFE|PLATO PIZZA|" & _
                                                "FUENTE|SOPERA")
                        StrVarios2 = Get_Campos("CRISTAL|BLANCO MATE|NEGRO|CON FLORES|LISO AZUL|" & _
                                                "LISO VERDE|BORDE DORADO")
                        StrVarios3 = Get_Campos("CUADRADO|REDONDO|OVALADO|EXAGONAL")
                        StrVarios4 = Get_Campos("")
                        StrVarios5 = Get_Campos("1|2")

                    ' 6 × 3 × 5 × 6 = 540 articles, all with family 1.
                    Case 25
                        ' Cortinas
                        StrVarios1 = Get_Campos("CORTINA BAÑO|CORTINA COCINA|CORTINA INFANTIL|" & _
                                                "CORTINA SALON|CORTINA JUVENIL|CORTINA DORMITORIO")
                        StrVarios2 = Get_Campos("LISA BLANCA|LISA AZUL|ESTAMPADO FLORAL")
                        StrVarios3 = Get_Campos("80X200|100X200|120X200|60X80|100X80")
                        StrVarios4 = Get_Campos("RASO|CON TUL|ALGODON|CON ENCAJE|LAMINADA|ESTOR")
                        StrVarios5 = Get_Campos("1")

                End Select

                ' The first list varies fastest, so consecutive codes differ in the first word of
                ' the description.
                For intL = 1 To UBound(StrVarios4)
                    For intK = 1 To UBound(StrVarios3)
                        For intJ = 1 To UBound(StrVarios2)
                            For intI = 1 To UBound(StrVarios1)

                                ' A fresh row for each combination, so nothing from the previous
                                ' article carries over.
                                DrTab = Datos.New_row("ART")

                                ' Called before any field is set. Every assignment below overrides
                                ' a default, and fields left unassigned keep whatever this call
                                ' put there.
                                Version7.Valores_Defecto_Fic(DrTab)

                                ' StrCodArt is a string. Adding 1 converts it to a number, and
                                ' formato pads it back to seven digits. Example: "0000123" becomes
                                ' "0000124". The value it starts from has to be numeric.
                                StrCodArt = formato(StrCodArt + 1, "0000000")

                                DrTab("CODART") = StrCodArt

                                ' "84", the seven-digit code and the leading digits of a random
                                ' number are cut to 12 characters and passed to Ean13. Example:
                                ' "84" & "0000124" & "193..." gives "840000124193". The string has
                                ' 12 digits only when the random number has at least three.
                                DrTab("EANART") = Version7.Ean13(Mid("84" & StrCodArt & ObjRnd.Next, 1, 12))

                                ' Pieces are joined in list order. Example in case 5: TORNILLO,
                                ' DOBLE ROSCA, 10 and X80 give "TORNILLO DOBLE ROSCA 10 X80".
                                DrTab("DESART") = StrVarios1(intI) + " " + _
                                                  StrVarios2(intJ) + " " + _
                                                  StrVarios3(intK) + " " + _
                                                  StrVarios4(intL)

                                ' 1 + Next Mod UBound picks an index from 1 to the list size.
                                ' Example: "1|8|9" has UBound 3, so index 1, 2 or 3 comes up with
                                ' about equal odds.
                                DrTab("FAMART") = StrVarios5(1 + ObjRnd.Next Mod UBound(StrVarios5))

                                ' Only pieces 1 to 15 can be drawn, so 2 in 15 articles get 50 or
                                ' 20 and the rest 999,99.
                                DrTab("MG1ART") = Get_Campos("50|20|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99")(1 + ObjRnd.Next Mod 15)

                                ' Same pattern: 2 in 15 articles get 100 or 80, the rest 999,99.
                                DrTab("MG2ART") = Get_Campos("100|80|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99|999,99")(1 + ObjRnd.Next Mod 15)

                                ' / binds tighter than Mod and Mod tighter than +, so this is 0 to
                                ' 49 plus 0.01 to 0.90. Example: 37 and 45 give 37 + 0.45 = 37.45.
                                DrTab("PV1ART") = ObjRnd.Next Mod 50 + (1 + ObjRnd.Next Mod 90) / 100

                                If DrTab("PV1ART") = 0 Then DrTab("PV1ART") = 5

                                ' Drawn independently of PV1ART with the same formula, so PV2ART
                                ' may be above or below it.
                                DrTab("PV2ART") = ObjRnd.Next Mod 50 + (1 + ObjRnd.Next Mod 90) / 100

                                If DrTab("PV2ART") = 0 Then DrTab("PV2ART") = 5

                                ' Each of the nine locations comes up with about equal odds.
                                DrTab("LOCART") = Get_Campos("P01|P02|P03|P04|P05|P06|P07|P08|P09")(1 + ObjRnd.Next Mod 9)

                                ' Only pieces 1 to 15 are reachable: 3 in 15 articles get a lot of
                                ' 5, 10 or 15, and the others an empty value.
                                DrTab("LOTART") = Get_Campos("5|10|15|||||||||||||||||||||||||||")(1 + ObjRnd.Next Mod 15)

                                ' Likewise only the first 15 weights, and below the first 15
                                ' volumes, can be chosen.
                                DrTab("PESART") = Get_Campos("0,1|0,2|0,3|1,5|1|2|3|2,5|3,5|1,5|1|1,5|1|1,5|1|1,5|1|1,5|1|1,5|1")(1 + ObjRnd.Next Mod 15)

                                DrTab("VOLART") = Get_Campos("0,1|0,2|0,3|0,2|0,3|0,2|0,3|0,2|0,3|0,2|0,3|0,2|0,3|0,2|0,3|0,3|0,3")(1 + ObjRnd.Next Mod 15)

                                ' Draws 1 to 10. A 3 gives IVAART "2" and a 4 gives "3", each
                                ' about one article in ten. The rest keep the value set by
                                ' Valores_Defecto_Fic.
                                Select Case 1 + ObjRnd.Next Mod 10
                                    Case 3
                                        DrTab("IVAART") = "2"
                                    Case 4
                                        DrTab("IVAART") = "3"
                                End Select

                                ' The numeric value of the code decides. Every 33rd code is
                                ' blocked with "S" and every 34th gets "A". A multiple of both,
                                ' such as 1122, ends with "A" because that check runs second.
                                If StrCodArt Mod 33 = 0 Then

                                    ' Example: code "0000066" is 66, and 66 Mod 33 = 0, so the
                                    ' article is blocked with one of the three warnings below.
                                    DrTab("BLQART") = "S"

                                    ' A warning text is drawn only for blocked codes, each of the
                                    ' three with about equal odds.
                                    Select Case 1 + ObjRnd.Next Mod 3
                                        Case 1
                                            DrTab("AVIART") = "SE DEJA DE FABRICAR HASTA NUEVO AVISO"
                                        Case 2
                                            DrTab("AVIART") = "PROBLEMAS TECNICOS CON EL ACABADO"
                                        Case 3
                                            DrTab("AVIART") = "HA CAMBIADO DE CODIGO Y AHORA ES EL ....."
                                    End Select

                                End If

                                If StrCodArt Mod 34 = 0 Then

                                    ' Example: "0000068" gives 68 Mod 34 = 0 but 68 Mod 33 = 2, so
                                    ' BLQART becomes "A" with one of the notices below.
                                    DrTab("BLQART") = "A"

                                    Select Case 1 + ObjRnd.Next Mod 3
                                        Case 1
                                            DrTab("AVIART") = "COMPROBAR EMBALAJE ANTES DE SERVIR"
                                        Case 2
                                            DrTab("AVIART") = "VERIFICAR OFERTAS ESPECIALES EN OTROS PRODUCTOS DE LA FAMILIA"
                                        Case 3
                                            DrTab("AVIART") = "SUELE ACOMPAÑARSE CON EL ARTICULO ......"
                                    End Select

                                End If

                                If IdPanta <> 0 Then
                                    Forms(IdPanta).Panta.Msg1.Text = "Artículos " & StrCodArt & " " & DrTab("DESART")
                                    Application.DoEvents()
                                End If

                                Version7.QuitarNulos(DrTab)
                                ' Each article is written as soon as it is built. StrCodArt
                                ' carries the last code into the next pass, so Max_Campo is read
                                ' only once, before the category loop.
                                Datos.Graba("ART", DrTab, "A")

                            Next
                        Next
                    Next
                Next

            Next
        End If

        ' Clientes
        If StrTratar_ttos = "S" Then

            ' New codes continue after the highest customer kept by the delete. If Max_Campo
            ' returns 9999, the first new code is "0010000".
            StrCodArt = Datos.Max_Campo("CLI", "CODCLI")

            ' Pass 1 builds private customers from 17 × 14 × 13 combinations of the first three
            ' lists. Pass 2 builds companies from 6 × 4 × 8. StrCodArt is not reset between
            ' passes, so company codes follow the last private one.
            For intN = 1 To 2

                Select Case intN

                    Case 1
                        ' Cliente particular
                        StrVarios1 = Get_Campos("ALEJANDRO|AGUSTIN|DOLORES|EDUARDO|EMILIO|GONZALO|HERMANOS|JOSE|" & _
                                                "JORGE|LAURA|LOURDES|MARCOS|MERCEDES|MIGUEL|NACHO|VICENTE|PABLO")
                        StrVarios2 = Get_Campos("PICAZO|OCHOA|RIVERA|NOGUERAS|NORIEGA|TEROL|SANZ|" & _
                                                "MONTORO|NAVARRO|SALOM|ALVAREZ|CABALLERO|RUBIO|" & _
                                                "DOMINGO")
                        StrVarios3 = Get_Campos("ROBLEDO|ROBLES|ORELLANA|NUÑEZ|FERRANDIS|FERRE|" & _
                                                "FERRERO|HEREDIA|ALPUENTE|SANJUAN|SEMPERE|MORA|" & _
                                                "CAMPOS")
                        StrVarios4 = Get_Campos("")

                    Case 2
                        ' Cliente empresa
                        StrVarios1 = Get_Campos("SUMINISTROS|INSTALACIONES|" & _
                                                "ALMACENES|REPUESTOS|" & _
                                                "MAQUINARIAS|COMERCIOS")
                        StrVarios2 = Get_Campos("Y SERVICIOS|CENTRO|ALONSO|" & _
                                                "INDUSTRIALES")
                        StrVarios3 = Get_Campos("HOGAR|SANCHEZ|MIROMAR|" & _
                                                "S.L.|C.B.|VALENCIA|CONDESA|S.A.")
                        StrVarios4 = Get_Campos("")

                End Select

                ' Only payment methods whose description contains GIRO, CONTADO or REPOSI are
                ' offered to customers.
                DsTab = Datos.Sel("SELECT CODFPA " & _
                                  "FROM FPA " & _
                                  "WHERE DESFPA LIKE '%GIRO%' " & _
                                  "OR DESFPA LIKE '%CONTADO%' " & _
                                  "OR DESFPA LIKE '%REPOSI%'")

                ' Routes, carriers, agents, postal codes and zones are reloaded on each pass and
                ' sampled by row index below.
                DsTab1 = Datos.Sel("SELECT CODRUT " & _
                                   "FROM RUT")

                ' Carriers with an empty code are left out of the choice.
                DsTab2 = Datos.Sel("SELECT CODENV " & _
                                   "FROM ENV " & _
                                   "WHERE CODENV <> ''")

                DsTab3 = Datos.Sel("SELECT CODAGE " & _
                                   "FROM AGE")

                ' Postal data comes only from five-character CPO codes, and at least one must
                ' exist.
                DsTab4 = Datos.Sel("SELECT * " & _
                                   "FROM CPO " & _
                                   "WHERE LEN(CODCPO) = 5")

                DsTab5 = Datos.Sel("SELECT * " & _
                                   "FROM ZON")

                For intL = 1 To UBound(StrVarios4)
                    For intK = 1 To UBound(StrVarios3)
                        For intJ = 1 To UBound(StrVarios2)
                            For intI = 1 To UBound(StrVarios1)

                                DrTab = Datos.New_row("CLI")

                                ' As with articles, defaults come first and the fields set below
                                ' replace them.
                                Version7.Valores_Defecto_Fic(DrTab)

                                ' Example: after "0010000" the next customer gets "0010001".
                                StrCodArt = formato(StrCodArt + 1, "0000000")

                                DrTab("CODCLI") = StrCodArt

                                DrTab("NOMCLI") = StrVarios1(intI) + " " + _
                                                  StrVarios2(intJ) + " " + _
                                                  StrVarios3(intK) + " " + _
                                                  StrVarios4(intL)

                                ' ObjRnd.Next Mod Rows.Count is an Integer Mod, so it raises
                                ' DivideByZeroException when a query returns no rows. FPA, RUT,
                                ' ENV, AGE, ZON and five-character CPO codes must each have at
                                ' least one row before customers are created.
                                DrTab("FPACLI") = DsTab.Tables(0).Rows(ObjRnd.Next Mod DsTab.Tables(0).Rows.Count).Item(0)

                                DrTab("RUTCLI") = DsTab1.Tables(0).Rows(ObjRnd.Next Mod DsTab1.Tables(0).Rows.Count).Item(0)

                                DrTab("ENVCLI") = DsTab2.Tables(0).Rows(ObjRnd.Next Mod DsTab2.Tables(0).Rows.Count).Item(0)

                                DrTab("AGECLI") = DsTab3.Tables(0).Rows(ObjRnd.Next Mod DsTab3.Tables(0).Rows.Count).Item(0)

                                ' Visit day is one of seven letters with about equal odds.
                                DrTab("VISCLI") = Get_Campos("L|M|X|J|V|S|D")(1 + ObjRnd.Next Mod 7)

                                ' One index feeds postal code, town and province, so the three
                                ' always come from the same CPO row.
                                intNum = ObjRnd.Next Mod DsTab4.Tables(0).Rows.Count

                                DrTab("CPOCLI") = DsTab4.Tables(0).Rows(intNum).Item("CODCPO")

                                DrTab("POBCLI") = DsTab4.Tables(0).Rows(intNum).Item("NOMCPO")

                                DrTab("PROCLI") = DsTab4.Tables(0).Rows(intNum).Item("PROCPO")

                                ' 1 + Next Mod UBound picks among entries 1 to UBound, skipping
                                ' the empty element 0.
                                DrTab("DIRCLI") = StrDireccion(1 + ObjRnd.Next Mod UBound(StrDireccion))

                                ' TIPCLI takes the first column of a random ZON row.
                                DrTab("TIPCLI") = DsTab5.Tables(0).Rows(ObjRnd.Next Mod DsTab5.Tables(0).Rows.Count).Item(0)

                                StrAux = ""

                                ' The numeric customer code picks the tax id style. Example: 10000
                                ' Mod 3 = 1 gives case 2, an id starting with "B". 10001 gives
                                ' case 3, built by Nif.
                                Select Case 1 + DrTab("CODCLI").ToString Mod 3
                                    Case 1
                                        ' The letter is followed by the whole random number, so
                                        ' these ids vary in length from one customer to the next.
                                        StrAux = "A" & ObjRnd.Next
                                    Case 2
                                        StrAux = "B" & ObjRnd.Next
                                    Case 3
                                        ' Nif receives a random number, and its result is stored
                                        ' as returned.
                                        StrAux = Nif(ObjRnd.Next)
                                End Select

                                DrTab("CIFCLI") = StrAux

                                ' Mid keeps up to seven digits of the random number, so the phone
                                ' has at most nine characters. A random number with fewer digits
                                ' gives a shorter one.
                                DrTab("TELCLI") = "96" & Mid(ObjRnd.Next, 1, 7)

                                ' Mobile numbers are "6" plus up to eight digits, nine characters
                                ' at most.
                                DrTab("TE1CLI") = "6" & Mid(ObjRnd.Next, 1, 8)

                                ' Drawn separately from TELCLI, so the two numbers normally
                                ' differ.
                                DrTab("TEXCLI") = "96" & Mid(ObjRnd.Next, 1, 7)

                                ' Contact and role are drawn separately, so any of the six
                                ' contacts can hold any of the six roles.
                                DrTab("PERCLI") = Get_Campos("Juan Sánchez|Luis Pérez|Ana Sanchis|" & _
                                                             "Miguel Rodriguez|Alberto Muñoz|Sandra Beltrán")(1 + ObjRnd.Next Mod 6)

                                DrTab("CGOCLI") = Get_Campos("Gerente|Jefe Compras|Dpto.Contabilidad|" & _
                                                             "Dpto.Administración|Jefe Ventas|" & _
                                                             "Jefe Almacén")(1 + ObjRnd.Next Mod 6)

                                ' Spaces and dots are stripped from the name and the result is
                                ' lowercased. Names that differ only in spacing or dots give the
                                ' same web and mail values.
                                DrTab("WEBCLI") = LCase("www." & Replace(Replace(DrTab("NOMCLI"), " ", ""), ".", "") & ".com")

                                ' Built from the same stripped name as WEBCLI, so both share one
                                ' lowercase stem.
                                DrTab("EMACLI") = LCase(Replace(Replace(DrTab("NOMCLI"), " ", ""), ".", "") & "@demo.com")

                                ' Three in five customers get 0 and the rest 30 or 20. The next
                                ' two fields follow the same odds pattern with their own values.
                                DrTab("DCOCLI") = Get_Campos("0|0|0|30|20")(1 + ObjRnd.Next Mod 5)

                                ' DPPCLI is 0 for three customers in five. DESCLI is 0 for four in
                                ' five.
                                DrTab("DPPCLI") = Get_Campos("0|0|0|2|3")(1 + ObjRnd.Next Mod 5)

                                DrTab("DESCLI") = Get_Campos("0|0|0|0|1")(1 + ObjRnd.Next Mod 5)

                                ' Datos muestra(para cada elemento)
                                If StrCodArt Mod 55 = 0 Then

                                    ' Every 55th code is blocked with "S" and every 56th gets "A".
                                    ' A multiple of both, such as 3080, ends with "A".
                                    DrTab("BLQCLI") = "S"

                                    Select Case 1 + ObjRnd.Next Mod 3
                                        Case 1
                                            DrTab("AVICLI") = "BLOQUEADO POR DEUDAS PENDIENTES"
                                        Case 2
                                            DrTab("AVICLI") = "NO REALIZA COMPRAS DESDE EL 2005"
                                        Case 3
                                            DrTab("AVICLI") = "HA CAMBIADO DE EMPRESA Y AHORA ES ....."
                                    End Select

                                End If

                                If StrCodArt Mod 56 = 0 Then

                                    DrTab("BLQCLI") = "A"

                                    Select Case 1 + ObjRnd.Next Mod 3
                                        Case 1
                                            DrTab("AVICLI") = "PEDIR CONFIRMACION A ADMINISTRACION ANTES DE SERVIR"
                                        Case 2
                                            DrTab("AVICLI") = "CONSULTAR CON JEFE DE VENTAS PEDIDOS SUPERIORES A 1000e"
                                        Case 3
                                            DrTab("AVICLI") = "ENTREGAR SIEMPRE PEDIDOS ADJUNTANDO FACTURA"
                                    End Select

                                End If

                                ' Withholding 15 goes on every 300th code, REQCLI "S" on every
                                ' 400th and IVACLI "N" on every 200th.
                                If StrCodArt Mod 300 = 0 Then DrTab("RETCLI") = 15

                                ' Example: code 1200 is a multiple of 300, 400 and 200. It gets
                                ' withholding 15, REQCLI "S" and IVACLI "N" together.
                                If StrCodArt Mod 400 = 0 Then DrTab("REQCLI") = "S"

                                If StrCodArt Mod 200 = 0 Then DrTab("IVACLI") = "N"

                                If IdPanta <> 0 Then
                                    Forms(IdPanta).Panta.Msg1.Text = "Clientes " & StrCodArt & " " & DrTab("NOMCLI")
                                    Application.DoEvents()
                                End If

                                Version7.QuitarNulos(DrTab)
                                ' The customer is written before its shipping address is built, so
                                ' every DIE row follows an existing CLI row.
                                Datos.Graba("CLI", DrTab, "A")

                                ' Direcciones de env¡o
                                If ObjRnd.Next Mod 5 = 0 Then

                                    ' About one customer in five gets a shipping address. DrTab is
                                    ' reused because the customer row has already been written.
                                    DrTab = Datos.New_row("DIE")

                                    ' Links the address to the customer just written through the
                                    ' same code string.
                                    DrTab("CLIDIE") = StrCodArt
                                    ' Finds the first free address number for this customer; for a
                                    ' customer just created this is 1. If 1 to 100 all exist, the
                                    ' For loop leaves intIAux at 101.
                                    For intIAux = 1 To 100
                                        If Not Datos.Existe_Die(StrCodArt, intIAux) Then
                                            Exit For
                                        End If
                                    Next
                                    DrTab("CODDIE") = intIAux

                                    ' Drawn independently of the customer's own postal row, so the
                                    ' shipping town usually differs from the main one.
                                    intNum = ObjRnd.Next Mod DsTab4.Tables(0).Rows.Count

                                    DrTab("CPEDIE") = DsTab4.Tables(0).Rows(intNum).Item("CODCPO")

                                    DrTab("POEDIE") = DsTab4.Tables(0).Rows(intNum).Item("NOMCPO")

                                    DrTab("PREDIE") = DsTab4.Tables(0).Rows(intNum).Item("PROCPO")

                                    DrTab("DIEDIE") = StrDireccion(1 + ObjRnd.Next Mod UBound(StrDireccion))

                                    DrTab("TELDIE") = "96" & Mid(ObjRnd.Next, 1, 7)

                                    Version7.QuitarNulos(DrTab)
                                    Datos.Graba("DIE", DrTab, "A")

                                End If

                            Next
                        Next
                    Next
                Next

            Next

        End If

        ' Proveedores
        If StrTratar_ttos = "S" Then

            ' Same numbering as customers: codes continue after the highest remaining supplier.
            StrCodArt = Datos.Max_Campo("PRO", "CODPRO")

            ' A single pass. The Select Case keeps the same layout as the customer block.
            For intN = 1 To 1

                Select Case intN

                    Case 1
                        StrVarios1 = Get_Campos("INDUSTRIAS|COMERCIAL|SUMINISTROS|BRICOLAJE|JOSE|" & _
                                                "HIJOS DE|ALMACENES")
                        StrVarios2 = Get_Campos("ANDRES|MARIA|ANTONIO|CARLOS|FRANCISCA|VALERO|MANUEL")
                        StrVarios3 = Get_Campos("ORTELLS|PASTOR|VALERO|PEREZ|LOZANO|GINER")
                        StrVarios4 = Get_Campos("S.L.|S.A.|C.B.|S.A.L.|S.L.U.")

                End Select

                ' Same payment filter as for customers.
                DsTab = Datos.Sel("SELECT CODFPA " & _
                                  "FROM FPA " & _
                                  "WHERE DESFPA LIKE '%GIRO%' " & _
                                  "OR DESFPA LIKE '%CONTADO%' " & _
                                  "OR DESFPA LIKE '%REPOSI%'")

                DsTab4 = Datos.Sel("SELECT * " & _
                                   "FROM CPO " & _
                                   "WHERE LEN(CODCPO) = 5")

                ' Seven first words, seven second, six third and five endings give 7 × 7 × 6 × 5 =
                ' 1470 suppliers.
                For intL = 1 To UBound(StrVarios4)
                    For intK = 1 To UBound(StrVarios3)
                        For intJ = 1 To UBound(StrVarios2)
                            For intI = 1 To UBound(StrVarios1)

                                DrTab = Datos.New_row("PRO")

                                Version7.Valores_Defecto_Fic(DrTab)

                                ' If 999999 is the highest supplier kept, the first new code is
                                ' "1000000", still seven digits.
                                StrCodArt = formato(StrCodArt + 1, "0000000")

                                DrTab("CODPRO") = StrCodArt

                                DrTab("NOMPRO") = StrVarios1(intI) + " " + _
                                                  StrVarios2(intJ) + " " + _
                                                  StrVarios3(intK) + " " + _
                                                  StrVarios4(intL)

                                ' Suppliers get payment method, postal data, address, tax id,
                                ' phones, contact and discounts. They get no route, carrier,
                                ' agent, visit day or zone. AGEPRO and ENVPRO, read by the note
                                ' step, keep whatever New_row and Valores_Defecto_Fic left in
                                ' them.
                                DrTab("FPAPRO") = DsTab.Tables(0).Rows(ObjRnd.Next Mod DsTab.Tables(0).Rows.Count).Item(0)

                                intNum = ObjRnd.Next Mod DsTab4.Tables(0).Rows.Count

                                DrTab("CPOPRO") = DsTab4.Tables(0).Rows(intNum).Item("CODCPO")

                                DrTab("POBPRO") = DsTab4.Tables(0).Rows(intNum).Item("NOMCPO")

                                DrTab("PROPRO") = DsTab4.Tables(0).Rows(intNum).Item("PROCPO")

                                DrTab("DIRPRO") = StrDireccion(1 + ObjRnd.Next Mod UBound(StrDireccion))

                                StrAux = ""

                                ' Example: 1000000 Mod 3 = 1, so case 2 applies and the id starts
                                ' with "B".
                                Select Case 1 + DrTab("CODPRO").ToString Mod 3
                                    Case 1
                                        StrAux = "A" & ObjRnd.Next
                                    Case 2
                                        StrAux = "B" & ObjRnd.Next
                                    Case 3
                                        StrAux = Nif(ObjRnd.Next)
                                End Select

                                DrTab("CIFPRO") = StrAux

                                DrTab("TELPRO") = "96" & Mid(ObjRnd.Next, 1, 7)

                                DrTab("TE1PRO") = "6" & Mid(ObjRnd.Next, 1, 8)

                                DrTab("TEXPRO") = "96" & Mid(ObjRnd.Next, 1, 7)

                                DrTab("PERPRO") = Get_Campos("Juan Sánchez|Luis Pérez|Ana Sanchis|" & _
                                                             "Miguel Rodriguez|Alberto Muñoz|Sandra Beltrán")(1 + ObjRnd.Next Mod 6)

                                DrTab("CGOPRO") = Get_Campos("Gerente|Jefe Compras|Dpto.Contabilidad|" & _
                                                             "Dpto.Administración|Jefe Ventas|" & _
                                                             "Jefe Almacén")(1 + ObjRnd.Next Mod 6)

                                DrTab("WEBPRO") = LCase("www." & Replace(Replace(DrTab("NOMPRO"), " ", ""), ".", "") & ".com")

                                DrTab("EMAPRO") = LCase(Replace(Replace(DrTab("NOMPRO"), " ", ""), ".", "") & "@demo.com")

                                DrTab("DCOPRO") = Get_Campos("0|0|0|30|20")(1 + ObjRnd.Next Mod 5)

                                DrTab("DPPPRO") = Get_Campos("0|0|0|2|3")(1 + ObjRnd.Next Mod 5)

                                DrTab("DESPRO") = Get_Campos("0|0|0|0|1")(1 + ObjRnd.Next Mod 5)

                                ' Datos muestra(para cada elemento)
                                If StrCodArt Mod 300 = 0 Then DrTab("RETPRO") = 15

                                If IdPanta <> 0 Then
                                    Forms(IdPanta).Panta.Msg1.Text = "Proveedores " & StrCodArt & " " & DrTab("NOMPRO")
                                    Application.DoEvents()
                                End If

                                Version7.QuitarNulos(DrTab)
                                Datos.Graba("PRO", DrTab, "A")

                            Next
                        Next
                    Next
                Next

            Next

            ' Costes:
            DsTab1 = Datos.Sel("SELECT CODART, PV1ART " & _
                               "FROM ART " & _
                               "WHERE " & StrWhereArt)

            ' All suppliers are candidates here, including those with REGULARIZ, PROCESO DE FAB or
            ' VARIOS in the name that the note step skips.
            DsTab = Datos.Sel("SELECT CODPRO FROM PRO")

            ' Writes one cost row per stocked article, with a random supplier and the sale price
            ' PV1ART as its price.
            For Each DrTab1 In DsTab1.Tables(0).Rows

                DrTab = Datos.New_row("PRM")

                DrTab("PROPRM") = DsTab.Tables(0).Rows(ObjRnd.Next Mod DsTab.Tables(0).Rows.Count).Item(0)

                DrTab("ARTPRM") = DrTab1("CODART")

                ' The cost price is the article's PV1ART. The note step uses the same value when
                ' it has to create a missing PRM row.
                DrTab("PREPRM") = DrTab1("PV1ART")

                ' Discount is 10, 20, 30 or 40 with equal odds.
                DrTab("DT1PRM") = Get_Campos("10|20|30|40")(1 + ObjRnd.Next Mod 4)

                ' Chr(65 + 0..29) gives character codes 65 to 94, that is A to Z followed by four
                ' symbols. Up to five digits of a random number follow.
                DrTab("SREPRM") = Chr(65 + ObjRnd.Next Mod 30) & Mid(ObjRnd.Next, 1, 5)

                If IdPanta <> 0 Then
                    Forms(IdPanta).Panta.Msg1.Text = "Costes art. " & DrTab1.Item("CODART")
                    Application.DoEvents()
                End If

                Version7.QuitarNulos(DrTab)
                Datos.Graba("PRM", DrTab, "A")

            Next

        End If

        ' Alta de albaranes de proveedor
        ' CAP y DAP
        If StrTratar_ttos = "S" Then

            ' LEFT OUTER JOIN keeps suppliers with no matching carrier. Their NOMENV comes back as
            ' DBNull.
            DsTab = Datos.Sel("SELECT CODPRO,NOMPRO,FPAPRO,AGEPRO,DIXPRO,DCOPRO,DPPPRO,DESPRO,IVAPRO,REQPRO,ENVPRO,NOMENV " & _
                              "FROM PRO LEFT OUTER JOIN ENV ON ENVPRO = CODENV")

            ' GLOART is selected only here, for the lot test on each line.
            DsTab1 = Datos.Sel("SELECT CODART,DESART,PV1ART,UPCART,KOUART,GLOART " & _
                               "FROM ART " & _
                               "WHERE " & StrWhereArt)

            ' Only numeric user codes qualify, so ADMIN never becomes an EMP value.
            DsTab2 = Datos.Sel("SELECT CODUSU " & _
                               "FROM USU " & _
                               "WHERE ISNUMERIC(CODUSU) = 1")

            ' Writes 300 supplier notes. Each header is followed by its lines and a totals update.
            For intK = 1 To 300

                ' Datos de Cabecera
                DrTab = Datos.New_row("CAP")

                DrTab("DOCCAP") = "ALB"

                DrTab("TIPCAP") = "0"

                ' Supplier notes take their number from Contador_Acu with 8, while the customer
                ' documents below pass 2.
                DrTab("NUMCAP") = Contador_Acu(B1, "", "G", 8)

                ' Overwritten on every pass; after the loop it keeps the last note's number, which
                ' the fabrication step further down relies on.
                mCodCap = DrTab("NUMCAP")

                ' Suppliers whose name contains REGULARIZ, PROCESO DE FAB or VARIOS are never
                ' chosen for a note. The loop ends only once another supplier comes up, so at
                ' least one such supplier must exist.
                Do
                    intNum = ObjRnd.Next Mod DsTab.Tables(0).Rows.Count
                Loop While (InStr(DsTab.Tables(0).Rows(intNum)("NOMPRO"), "REGULARIZ") > 0) Or _
                           (InStr(DsTab.Tables(0).Rows(intNum)("NOMPRO"), "PROCESO DE FAB") > 0) Or _
                           (InStr(DsTab.Tables(0).Rows(intNum)("NOMPRO"), "VARIOS") > 0)

                ' The header takes its code, payment method, agent, address, discounts, tax flags
                ' and carrier from the accepted supplier row.
                DrTab("PROCAP") = DsTab.Tables(0).Rows(intNum).Item("CODPRO")

                DrTab("FPACAP") = DsTab.Tables(0).Rows(intNum).Item("FPAPRO")

                DrTab("AGECAP") = DsTab.Tables(0).Rows(intNum).Item("AGEPRO")

                DrTab("DIECAP") = DsTab.Tables(0).Rows(intNum).Item("DIXPRO")

                DrTab("DCOCAP") = DsTab.Tables(0).Rows(intNum).Item("DCOPRO")

                DrTab("DPPCAP") = DsTab.Tables(0).Rows(intNum).Item("DPPPRO")

                DrTab("DESCAP") = DsTab.Tables(0).Rows(intNum).Item("DESPRO")

                DrTab("IVACAP") = DsTab.Tables(0).Rows(intNum).Item("IVAPRO")

                DrTab("REQCAP") = DsTab.Tables(0).Rows(intNum).Item("REQPRO")

                DrTab("ENVCAP") = DsTab.Tables(0).Rows(intNum).Item("ENVPRO")

                DrTab("FMECAP") = DsTab.Tables(0).Rows(intNum).Item("NOMENV")

                ' An Integer Mod 0.6 gives a Double of about 0, 0.2 or 0.4, so the hour runs from
                ' 8 to about 19.4. Example: 17 Mod 12 = 5 and 7 Mod 0.6 ≈ 0.4 give about 13.4.
                DrTab("HORCAP") = 8 + ObjRnd.Next Mod 12 + ObjRnd.Next Mod 0.6

                ' Each header gets its own month from Mes_demo.
                IntMes = Mes_demo()

                ' Dates use the current year and the month from Mes_demo. Days 1 to 28 exist in
                ' every month.
                IntAno = Date.Today.Year

                ' Addition binds tighter than &, so the day is computed before concatenation.
                ' Example: a draw of 13 gives day 14 and the text "14/" followed by month, "/" and
                ' year.
                DrTab("FECCAP") = 1 + ObjRnd.Next Mod 28 & "/" & IntMes & "/" & IntAno

                DrTab("ESTCAP") = "P"

                DrTab("EMPCAP") = DsTab2.Tables(0).Rows(ObjRnd.Next Mod DsTab2.Tables(0).Rows.Count).Item(0)

                Version7.QuitarNulos(DrTab)
                ' The header is saved before its lines, so the lines can refer to NUMCAP. Totals
                ' are recomputed after the last line.
                Datos.Graba("CAP", DrTab, "A")

                ' Datos de l¡neas
                For intI = 1 To 1 + ObjRnd.Next Mod 20

                    ' Each note gets one to 20 lines, numbered 10, 20, 30 and so on.
                    DrTabLin = Datos.New_row("DAP")

                    DrTabLin("DOCDAP") = DrTab("DOCCAP")

                    DrTabLin("TIPDAP") = DrTab("TIPCAP")

                    ' Lines point to their header through the document, kind and number copied
                    ' from it.
                    DrTabLin("CDPDAP") = DrTab("NUMCAP")

                    DrTabLin("LINDAP") = intI * 10

                    DrTabLin("ALMDAP") = Par("WAL")

                    ' Each line draws independently, so one stocked article may appear more than
                    ' once on the same note.
                    intNum = ObjRnd.Next Mod DsTab1.Tables(0).Rows.Count

                    DrTabLin("CODDAP") = DsTab1.Tables(0).Rows(intNum).Item("CODART")

                    DrTabLin("DESDAP") = DsTab1.Tables(0).Rows(intNum).Item("DESART")

                    ' When Get_Prm sets B1, a PRM row is written for this supplier and article and
                    ' then read again. Price and discount below therefore come from a PRM row.
                    DsTabAnt = Datos.Get_Prm(B1, DrTabLin("CODDAP"), DrTab("PROCAP"))

                    If B1 Then

                        DrTabAnt = Datos.New_row("PRM")

                        DrTabAnt("PROPRM") = DrTab("PROCAP")

                        DrTabAnt("ARTPRM") = DrTabLin("CODDAP")

                        ' The new row follows the same price and discount rules as the cost step
                        ' above.
                        DrTabAnt("PREPRM") = DsTab1.Tables(0).Rows(intNum).Item("PV1ART")

                        DrTabAnt("DT1PRM") = Get_Campos("10|20|30|40")(1 + ObjRnd.Next Mod 4)

                        DrTabAnt("SREPRM") = Chr(65 + ObjRnd.Next Mod 30) & Mid(ObjRnd.Next, 1, 5)

                        Version7.QuitarNulos(DrTabAnt)
                        Datos.Graba("PRM", DrTabAnt, "A")

                        ' Read again so DsTabAnt now holds the row just written.
                        DsTabAnt = Datos.Get_Prm(B1, DrTabLin("CODDAP"), DrTab("PROCAP"))

                    End If

                    ' Takes the first PRM row returned when several exist for the pair.
                    DrTabLin("PREDAP") = DsTabAnt.Tables(0).Rows(0).Item("PREPRM")

                    DrTabLin("DT1DAP") = DsTabAnt.Tables(0).Rows(0).Item("DT1PRM")

                    DrTabLin("UPCDAP") = DsTab1.Tables(0).Rows(intNum).Item("UPCART")
                    ' KOUART "K" articles are entered by weight and all others by quantity; either
                    ' way the amount is 5 to 24.
                    If DsTab1.Tables(0).Rows(intNum).Item("KOUART") = "K" Then
                        DrTabLin("PESDAP") = 5 + ObjRnd.Next Mod 20
                    Else
                        DrTabLin("CANDAP") = 5 + ObjRnd.Next Mod 20
                    End If

                    DrTabLin("KOUDAP") = DsTab1.Tables(0).Rows(intNum).Item("KOUART")

                    ' Called once price, discount, UPC, quantity or weight and KOU are on the row.
                    ' The warehouse can still change after this.
                    DrTabLin("TOTDAP") = Version7.Total_Linea(DrTabLin, "DAP")

                    ' Lots are computed only for GLOART "S" articles, using the header's supplier
                    ' and date.
                    If Cadena(DsTab1.Tables(0).Rows(intNum).Item("GLOART")) = "S" Then
                        DrTabLin("LOTDAP") = _
                        Version7.Calcula_Lote("CAP", _
                                              "DAP", _
                                              DrTab("DOCCAP"), _
                                              DrTab("TIPCAP"), _
                                              DrTab("NUMCAP"), _
                                              DrTabLin("CODDAP"), _
                                              DrTab("PROCAP"), _
                                              "", _
                                              DrTab("FECCAP"))
                    End If

                    If StrTratar_ttos = "S" Then

                        ' Lines start in warehouse Par("WAL"). One in 5 switch to 2, and then one
                        ' in 6 switch to 3, overriding 2. Roughly one sixth end in 3, one sixth in
                        ' 2 and two thirds in the default.
                        If ObjRnd.Next Mod 5 = 0 Then
                            DrTabLin("ALMDAP") = 2
                        End If

                        If ObjRnd.Next Mod 6 = 0 Then
                            DrTabLin("ALMDAP") = 3
                        End If

                    Else

                        DrTabLin("ALMDAP") = Par("WAL")

                    End If

                    Version7.QuitarNulos(DrTabLin)
                    Datos.Graba("DAP", DrTabLin, "A")

                Next

                ' Runs after all lines are written, so the header totals include every line.
                ' Supplier notes pass "R" and customer documents "E".
                Version7.Actualiza_Totales_Doc("R", "ALB", "0", DrTab("NUMCAP"))

                If IdPanta <> 0 Then
                    Forms(IdPanta).Panta.Msg1.Text = "Alb.proveed. " & intK
                    Application.DoEvents()
                End If

            Next

        End If

        ' Alta de Presup clientes
        ' CRC y DRC
        If StrTratar_ttos = "S" Then

            ' Same LEFT OUTER JOIN as for suppliers. Customers without a matching carrier still
            ' qualify and get a DBNull NOMENV.
            DsTab = Datos.Sel("SELECT CODCLI,FPACLI,AGECLI,DIXCLI,DCOCLI,DPPCLI,DESCLI,IVACLI,REQCLI,ENVCLI,NOMENV " & _
                              "FROM CLI LEFT OUTER JOIN ENV ON ENVCLI = CODENV")

            DsTab1 = Datos.Sel("SELECT CODART,DESART,PV1ART,UPCART,KOUART " & _
                               "FROM ART " & _
                               "WHERE " & StrWhereArt)

            DsTab2 = Datos.Sel("SELECT CODUSU " & _
                               "FROM USU " & _
                               "WHERE ISNUMERIC(CODUSU) = 1")

            ' Writes 200 quotes in state "P".
            For intK = 1 To 200

                ' Datos de Cabecera
                DrTab = Datos.New_row("CRC")

                DrTab("DOCCRC") = "PRE"

                DrTab("TIPCRC") = "0"

                DrTab("NUMCRC") = Contador_Acu(B1, "", "G", 2)

                ' Any customer row can be chosen, including those kept by the initial delete.
                intNum = ObjRnd.Next Mod DsTab.Tables(0).Rows.Count

                DrTab("CLICRC") = DsTab.Tables(0).Rows(intNum).Item("CODCLI")

                DrTab("FPACRC") = DsTab.Tables(0).Rows(intNum).Item("FPACLI")

                DrTab("AGECRC") = DsTab.Tables(0).Rows(intNum).Item("AGECLI")

                DrTab("DIECRC") = DsTab.Tables(0).Rows(intNum).Item("DIXCLI")

                DrTab("DCOCRC") = DsTab.Tables(0).Rows(intNum).Item("DCOCLI")

                DrTab("DPPCRC") = DsTab.Tables(0).Rows(intNum).Item("DPPCLI")

                DrTab("DESCRC") = DsTab.Tables(0).Rows(intNum).Item("DESCLI")

                DrTab("IVACRC") = DsTab.Tables(0).Rows(intNum).Item("IVACLI")

                DrTab("REQCRC") = DsTab.Tables(0).Rows(intNum).Item("REQCLI")

                DrTab("ENVCRC") = DsTab.Tables(0).Rows(intNum).Item("ENVCLI")

                DrTab("FMECRC") = DsTab.Tables(0).Rows(intNum).Item("NOMENV")

                DrTab("HORCRC") = 8 + ObjRnd.Next Mod 12 + ObjRnd.Next Mod 0.6

                IntMes = Mes_demo()

                IntAno = Date.Today.Year

                DrTab("FECCRC") = 1 + ObjRnd.Next Mod 28 & "/" & IntMes & "/" & IntAno

                DrTab("ESTCRC") = "P"

                DrTab("EMPCRC") = DsTab2.Tables(0).Rows(ObjRnd.Next Mod DsTab2.Tables(0).Rows.Count).Item(0)

                Version7.QuitarNulos(DrTab)
                Datos.Graba("CRC", DrTab, "A")

                ' Datos de l¡neas
                For intI = 1 To 1 + ObjRnd.Next Mod 30

                    ' Quotes get one to 30 lines, numbered in steps of 10; orders and customer
                    ' notes below follow the same pattern.
                    DrTabLin = Datos.New_row("DRC")

                    DrTabLin("DOCDRC") = DrTab("DOCCRC")

                    DrTabLin("TIPDRC") = DrTab("TIPCRC")

                    DrTabLin("CDCDRC") = DrTab("NUMCRC")

                    DrTabLin("LINDRC") = intI * 10

                    DrTabLin("ALMDRC") = Par("WAL")

                    intNum = ObjRnd.Next Mod DsTab1.Tables(0).Rows.Count

                    DrTabLin("CODDRC") = DsTab1.Tables(0).Rows(intNum).Item("CODART")

                    DrTabLin("DESDRC") = DsTab1.Tables(0).Rows(intNum).Item("DESART")

                    ' Line discount is 0, 3, 5 or 10 with equal odds.
                    DrTabLin("DT1DRC") = Get_Campos("0|3|5|10")(1 + ObjRnd.Next Mod 4)

                    ' The price comes straight from PV1ART, not from PRM as on supplier lines.
                    DrTabLin("PREDRC") = DsTab1.Tables(0).Rows(intNum).Item("PV1ART")

                    DrTabLin("UPCDRC") = DsTab1.Tables(0).Rows(intNum).Item("UPCART")
                    If DsTab1.Tables(0).Rows(intNum).Item("KOUART") = "K" Then
                        DrTabLin("PESDRC") = 5 + ObjRnd.Next Mod 20
                    Else
                        DrTabLin("CANDRC") = 5 + ObjRnd.Next Mod 20
                        ' Boxes copy the quantity; weighed lines leave both unset.
                        DrTabLin("CAJDRC") = DrTabLin("CANDRC")
                    End If

                    DrTabLin("KOUDRC") = DsTab1.Tables(0).Rows(intNum).Item("KOUART")

                    DrTabLin("TOTDRC") = Version7.Total_Linea(DrTabLin, "DRC")

                    If StrTratar_ttos = "S" Then

                        If ObjRnd.Next Mod 5 = 0 Then
                            DrTabLin("ALMDRC") = 2
                        End If

                        If ObjRnd.Next Mod 6 = 0 Then
                            DrTabLin("ALMDRC") = 3
                        End If

                    Else

                        DrTabLin("ALMDRC") = Par("WAL")

                    End If

                    Version7.QuitarNulos(DrTabLin)
                    Datos.Graba("DRC", DrTabLin, "A")

                Next

                ' Runs once per quote after its last line, with the header's own document, kind
                ' and number.
                Version7.Actualiza_Totales_Doc("E", DrTab("DOCCRC"), DrTab("TIPCRC"), DrTab("NUMCRC"))

                If IdPanta <> 0 Then
                    Forms(IdPanta).Panta.Msg1.Text = "PRE.cliente " & intK
                    Application.DoEvents()
                End If

            Next

        End If

        ' Alta de pedidos casa
        ' CPC y DPC
        If StrTratar_ttos = "S" Then

            DsTab = Datos.Sel("SELECT CODCLI,FPACLI,AGECLI,DIXCLI,DCOCLI,DPPCLI,DESCLI,IVACLI,REQCLI,ENVCLI,NOMENV " & _
                              "FROM CLI LEFT OUTER JOIN ENV ON ENVCLI = CODENV")

            DsTab1 = Datos.Sel("SELECT CODART,DESART,PV1ART,UPCART,KOUART " & _
                               "FROM ART " & _
                               "WHERE " & StrWhereArt)

            DsTab2 = Datos.Sel("SELECT CODUSU " & _
                               "FROM USU " & _
                               "WHERE ISNUMERIC(CODUSU) = 1")

            ' Writes 300 orders following the quote pattern, with lines from 1 to 30.
            For intK = 1 To 300

                ' Datos de Cabecera
                DrTab = Datos.New_row("CPC")

                DrTab("DOCCPC") = "PED"

                DrTab("TIPCPC") = "0"

                DrTab("NUMCPC") = Contador_Acu(B1, "", "G", 2)

                intNum = ObjRnd.Next Mod DsTab.Tables(0).Rows.Count

                DrTab("CLICPC") = DsTab.Tables(0).Rows(intNum).Item("CODCLI")

                DrTab("FPACPC") = DsTab.Tables(0).Rows(intNum).Item("FPACLI")

                DrTab("AGECPC") = DsTab.Tables(0).Rows(intNum).Item("AGECLI")

                DrTab("DIECPC") = DsTab.Tables(0).Rows(intNum).Item("DIXCLI")

                DrTab("DCOCPC") = DsTab.Tables(0).Rows(intNum).Item("DCOCLI")

                DrTab("DPPCPC") = DsTab.Tables(0).Rows(intNum).Item("DPPCLI")

                DrTab("DESCPC") = DsTab.Tables(0).Rows(intNum).Item("DESCLI")

                DrTab("IVACPC") = DsTab.Tables(0).Rows(intNum).Item("IVACLI")

                DrTab("REQCPC") = DsTab.Tables(0).Rows(intNum).Item("REQCLI")

                DrTab("ENVCPC") = DsTab.Tables(0).Rows(intNum).Item("ENVCLI")

                DrTab("FMECPC") = DsTab.Tables(0).Rows(intNum).Item("NOMENV")

                DrTab("HORCPC") = 8 + ObjRnd.Next Mod 12 + ObjRnd.Next Mod 0.6

                IntMes = Mes_demo()

                IntAno = Date.Today.Year

                DrTab("FECCPC") = 1 + ObjRnd.Next Mod 28 & "/" & IntMes & "/" & IntAno

                DrTab("ESTCPC") = "P"

                DrTab("EMPCPC") = DsTab2.Tables(0).Rows(ObjRnd.Next Mod DsTab2.Tables(0).Rows.Count).Item(0)

                Version7.QuitarNulos(DrTab)
                Datos.Graba("CPC", DrTab, "A")

                ' Datos de l¡neas
                For intI = 1 To 1 + ObjRnd.Next Mod 30

                    DrTabLin = Datos.New_row("DPC")

                    DrTabLin("DOCDPC") = DrTab("DOCCPC")

                    DrTabLin("TIPDPC") = DrTab("TIPCPC")

                    DrTabLin("CDCDPC") = DrTab("NUMCPC")

                    DrTabLin("LINDPC") = intI * 10

                    DrTabLin("ALMDPC") = Par("WAL")

                    intNum = ObjRnd.Next Mod DsTab1.Tables(0).Rows.Count

                    DrTabLin("CODDPC") = DsTab1.Tables(0).Rows(intNum).Item("CODART")

                    DrTabLin("DESDPC") = DsTab1.Tables(0).Rows(intNum).Item("DESART")

                    DrTabLin("DT1DPC") = Get_Campos("0|3|5|10")(1 + ObjRnd.Next Mod 4)

                    DrTabLin("PREDPC") = DsTab1.Tables(0).Rows(intNum).Item("PV1ART")

                    DrTabLin("UPCDPC") = DsTab1.Tables(0).Rows(intNum).Item("UPCART")
                    If DsTab1.Tables(0).Rows(intNum).Item("KOUART") = "K" Then
                        DrTabLin("PESDPC") = 5 + ObjRnd.Next Mod 20
                    Else
                        DrTabLin("CANDPC") = 5 + ObjRnd.Next Mod 20
                        DrTabLin("CAJDPC") = DrTabLin("CANDPC")
                    End If

                    DrTabLin("KOUDPC") = DsTab1.Tables(0).Rows(intNum).Item("KOUART")

                    DrTabLin("TOTDPC") = Version7.Total_Linea(DrTabLin, "DPC")

                    If StrTratar_ttos = "S" Then

                        If ObjRnd.Next Mod 5 = 0 Then
                            DrTabLin("ALMDPC") = 2
                        End If

                        If ObjRnd.Next Mod 6 = 0 Then
                            DrTabLin("ALMDPC") = 3
                        End If

                    Else

                        DrTabLin("ALMDPC") = Par("WAL")

                    End If

                    Version7.QuitarNulos(DrTabLin)
                    Datos.Graba("DPC", DrTabLin, "A")

                Next

                Version7.Actualiza_Totales_Doc("E", DrTab("DOCCPC"), DrTab("TIPCPC"), DrTab("NUMCPC"))

                If IdPanta <> 0 Then
                    Forms(IdPanta).Panta.Msg1.Text = "Ped.cliente " & intK
                    Application.DoEvents()
                End If

            Next

        End If

        ' Alta de albaranes clientes
        ' CAC y DAC
        If StrTratar_ttos = "S" Then

            ' INNER JOIN with ENV, unlike the LEFT OUTER JOIN used for quotes and orders.
            ' Customers without a matching carrier never get a delivery note.
            DsTab = Datos.Sel("SELECT CODCLI,FPACLI,AGECLI,DIXCLI,DCOCLI,DPPCLI,DESCLI,IVACLI,REQCLI,ENVCLI,NOMENV " & _
                              "FROM CLI INNER JOIN ENV ON ENVCLI = CODENV")

            ' KOUART is not selected, since every delivery note line below is set by quantity.
            DsTab1 = Datos.Sel("SELECT CODART,DESART,PV1ART,UPCART " & _
                               "FROM ART " & _
                               "WHERE " & StrWhereArt)

            DsTab2 = Datos.Sel("SELECT CODUSU " & _
                               "FROM USU " & _
                               "WHERE ISNUMERIC(CODUSU) = 1")

            ' Writes 300 customer delivery notes in state "P".
            For intK = 1 To 300

                ' Datos de Cabecera
                DrTab = Datos.New_row("CAC")

                DrTab("DOCCAC") = "ALB"

                DrTab("TIPCAC") = "0"

                DrTab("NUMCAC") = Contador_Acu(B1, "", "G", 2)

                ' The index ranges only over customers that passed the INNER JOIN.
                intNum = ObjRnd.Next Mod DsTab.Tables(0).Rows.Count

                DrTab("CLICAC") = DsTab.Tables(0).Rows(intNum).Item("CODCLI")

                DrTab("FPACAC") = DsTab.Tables(0).Rows(intNum).Item("FPACLI")

                DrTab("AGECAC") = DsTab.Tables(0).Rows(intNum).Item("AGECLI")

                DrTab("DIECAC") = DsTab.Tables(0).Rows(intNum).Item("DIXCLI")

                DrTab("DCOCAC") = DsTab.Tables(0).Rows(intNum).Item("DCOCLI")

                DrTab("DPPCAC") = DsTab.Tables(0).Rows(intNum).Item("DPPCLI")

                DrTab("DESCAC") = DsTab.Tables(0).Rows(intNum).Item("DESCLI")

                DrTab("IVACAC") = DsTab.Tables(0).Rows(intNum).Item("IVACLI")

                DrTab("REQCAC") = DsTab.Tables(0).Rows(intNum).Item("REQCLI")

                DrTab("ENVCAC") = DsTab.Tables(0).Rows(intNum).Item("ENVCLI")

                DrTab("FMECAC") = DsTab.Tables(0).Rows(intNum).Item("NOMENV")

                DrTab("HORCAC") = 8 + ObjRnd.Next Mod 12 + ObjRnd.Next Mod 0.6

                IntMes = Mes_demo()

                IntAno = Date.Today.Year

                DrTab("FECCAC") = 1 + ObjRnd.Next Mod 28 & "/" & IntMes & "/" & IntAno

                DrTab("ESTCAC") = "P"

                DrTab("EMPCAC") = DsTab2.Tables(0).Rows(ObjRnd.Next Mod DsTab2.Tables(0).Rows.Count).Item(0)

                Version7.QuitarNulos(DrTab)
                Datos.Graba("CAC", DrTab, "A")

                ' Datos de l¡neas
                For intI = 1 To 1 + ObjRnd.Next Mod 30

                    DrTabLin = Datos.New_row("DAC")

                    DrTabLin("DOCDAC") = DrTab("DOCCAC")

                    DrTabLin("TIPDAC") = DrTab("TIPCAC")

                    DrTabLin("CDCDAC") = DrTab("NUMCAC")

                    DrTabLin("LINDAC") = intI * 10

                    DrTabLin("ALMDAC") = Par("WAL")

                    intNum = ObjRnd.Next Mod DsTab1.Tables(0).Rows.Count

                    DrTabLin("CODDAC") = DsTab1.Tables(0).Rows(intNum).Item("CODART")

                    DrTabLin("DESDAC") = DsTab1.Tables(0).Rows(intNum).Item("DESART")

                    DrTabLin("DT1DAC") = Get_Campos("0|3|5|10")(1 + ObjRnd.Next Mod 4)

                    DrTabLin("PREDAC") = DsTab1.Tables(0).Rows(intNum).Item("PV1ART")

                    DrTabLin("UPCDAC") = DsTab1.Tables(0).Rows(intNum).Item("UPCART")
                    ' Customer delivery note lines are always by quantity, 3 to 12 units, with
                    ' CAJDAC equal to it.
                    DrTabLin("CANDAC") = 3 + ObjRnd.Next Mod 10
                    DrTabLin("CAJDAC") = DrTabLin("CANDAC")

                    ' The total is computed before the warehouse may move to 2 or 3.
                    DrTabLin("TOTDAC") = Version7.Total_Linea(DrTabLin, "DAC")

                    ' There is no inner test of StrTratar_ttos here. The enclosing block already
                    ' requires "S".
                    If ObjRnd.Next Mod 5 = 0 Then
                        DrTabLin("ALMDAC") = 2
                    End If

                    If ObjRnd.Next Mod 6 = 0 Then
                        DrTabLin("ALMDAC") = 3
                    End If

                    Version7.QuitarNulos(DrTabLin)
                    Datos.Graba("DAC", DrTabLin, "A")

                Next

                Version7.Actualiza_Totales_Doc("E", DrTab("DOCCAC"), DrTab("TIPCAC"), DrTab("NUMCAC"))

                If IdPanta <> 0 Then
                    Forms(IdPanta).Panta.Msg1.Text = "Alb.cliente " & intK
                    Application.DoEvents()
                End If

            Next

        End If

        ' Alta de alb.fabricacion
        If StrTratar_ttos = "S" Then
            ' mCodCap holds the number of the last supplier delivery note created in the loop
            ' above. It stays 0 when that loop did not run. Lines are appended to that note, one
            ' for every stock row where SALARA exceeds ENTARA.
            If mCodCap <> 0 Then
                ' Stock rows whose SALARA exceeds ENTARA, across every warehouse and not filtered
                ' by StrWhereArt. The join with ART supplies description and UPC.
                DsTabAnt = Datos.Sel("SELECT ARTARA, DESART, ALMARA, ENTARA, SALARA, UPCART " & _
                                     "FROM ARA INNER JOIN ART ON ARTARA = CODART " & _
                                     "WHERE SALARA > ENTARA")
                ' Reloads the last supplier note header through Get_Cab with "R". Rows(0) expects
                ' that note to exist.
                DrTab = Datos.Get_Cab(B1, "ALB", "0", mCodCap, "R").Tables(0).Rows(0)
                ' One line per stock row. When no row qualifies the loop is skipped, and only the
                ' totals update below runs.
                For Each DrTabAnt In DsTabAnt.Tables(0).Rows
                    DrTabLin = Datos.New_row("DAP")
                    DrTabLin("DOCDAP") = DrTab("DOCCAP")
                    DrTabLin("TIPDAP") = DrTab("TIPCAP")
                    DrTabLin("CDPDAP") = DrTab("NUMCAP")
                    ' The new line number follows the highest one already on the note, so appended
                    ' lines never collide with the 10, 20, 30 numbering of the generated lines.
                    DrTabLin("LINDAP") = 10 + Datos.Max_Campo("DAP", "LINDAP", "DOCDAP = 'ALB' AND TIPDAP = '0' AND CDPDAP = " & DrTab("NUMCAP"))
                    ' The line takes the stock row's own warehouse rather than Par("WAL").
                    DrTabLin("ALMDAP") = DrTabAnt("ALMARA")
                    DrTabLin("CODDAP") = DrTabAnt("ARTARA")
                    DrTabLin("DESDAP") = DrTabAnt("DESART")
                    DrTabLin("PREDAP") = DrTabAnt("UPCART")
                    ' An article with no UPCART would give a zero-value line, so a price of 3, 5,
                    ' 7 or 9 is picked instead.
                    If DrTabLin("PREDAP") = 0 Then
                        DrTabLin("PREDAP") = Get_Campos("3|5|7|9")(1 + ObjRnd.Next Mod 4)
                    End If
                    DrTabLin("UPCDAP") = DrTabAnt("UPCART")
                    ' The quantity is 10 plus twice the excess of SALARA over ENTARA. Example:
                    ' ENTARA 5 and SALARA 12 give 10 + 2 × 7 = 24 units.
                    DrTabLin("CANDAP") = 10 + 2 * (-(DrTabAnt("ENTARA") - DrTabAnt("SALARA")))
                    DrTabLin("TOTDAP") = Version7.Total_Linea(DrTabLin, "DAP")
                    Version7.QuitarNulos(DrTabLin)
                    Datos.Graba("DAP", DrTabLin, "A")
                Next
                ' Recomputed once, after every appended line is written.
                Version7.Actualiza_Totales_Doc("R", DrTab("DOCCAP"), DrTab("TIPCAP"), DrTab("NUMCAP"))
            End If
        End If

        ' Valores m¡nimos y m ximos
        DsTabAnt = Datos.Sel("SELECT * " & _
                             "FROM ARA " & _
                             "WHERE ARTARA IN (SELECT CODART FROM ART WHERE " & _
                                                    StrWhereArt & ")")

        ' Runs whatever the flag, over the stock rows of stocked articles only.
        For Each DrTabAnt In DsTabAnt.Tables(0).Rows

            ' Minimums are 0, 5 or 10 and maximums 20 to 40, so the minimum always stays below the
            ' maximum. This step runs whatever the flag.
            DrTabAnt("MINARA") = Get_Campos("0|0|5|10")(1 + ObjRnd.Next Mod 4)

            DrTabAnt("MAXARA") = Get_Campos("20|25|30|40")(1 + ObjRnd.Next Mod 4)

            If IdPanta <> 0 Then
                Forms(IdPanta).Panta.Msg1.Text = "Stock min y max" & DrTabAnt.Item("ARTARA")
                Application.DoEvents()
            End If

            ' Only MINARA and MAXARA are passed as the columns to write.
            Datos.Graba("ARA", DrTabAnt, "S", , , , "MINARA,MAXARA")

        Next

        ' Insertar soportes imagen art¡culos
        If StrTratar_ttos = "S" Then

            ' Busca_Fotos returns the candidate image paths used below.
            DsFichero = Busca_Fotos()

            ' SELECT * so the whole row is at hand when Graba writes chosen columns back.
            DsTabAnt = Datos.Sel("SELECT * " & _
                                 "FROM ART " & _
                                 "WHERE " & StrWhereArt)

            For Each DrTabAnt In DsTabAnt.Tables(0).Rows

                If IdPanta <> 0 Then
                    Forms(IdPanta).Panta.Msg1.Text = "Artículos fotos " & DrTabAnt.Item("CODART")
                    Application.DoEvents()
                End If

                ' About one article in 33 gets a full-year offer: OF1ART 20 and OF2ART at 90% of
                ' PV1ART. Example: 12.50 becomes 11.25.
                If ObjRnd.Next Mod 33 = 0 Then
                    ' Offer dates are day/month/year text covering the whole current year.
                    DrTabAnt("IOFART") = "01/01/" & Date.Today.Year
                    DrTabAnt("FOFART") = "31/12/" & Date.Today.Year
                    DrTabAnt("OF1ART") = 20
                    DrTabAnt("OF2ART") = DrTabAnt("PV1ART") * 0.9
                    ' Saved at once. The Graba after the photo step writes these four columns
                    ' again along with ISNART.
                    Datos.Graba("ART", DrTabAnt, "S", , , , "IOFART,FOFART,OF1ART,OF2ART")
                End If

                ' Needs more than one found file; then about one article in five gets a random
                ' one.
                If UBound(DsFichero) > 1 AndAlso ObjRnd.Next Mod 5 = 0 Then
                    StrAux = DsFichero(1 + ObjRnd.Next Mod UBound(DsFichero))

                    If Existe_fic(StrAux, False) Then
                        DrTabAnt("ISNART") = "S"
                        ' Single quotes in the code are doubled so the filter stays a valid SQL
                        ' literal.
                        Datos.Guarda_Imagen(B1, "ART", "CODART", "IMAART", "CODART='" & Replace(DrTabAnt("CODART").ToString, "'", "''") & "'", StrAux)
                    End If
                End If

                ' Written for every article, whether or not an offer or photo was set.
                Datos.Graba("ART", DrTabAnt, "S", , , , "IOFART,FOFART,OF1ART,OF2ART,ISNART")

            Next

        End If

        If IdPanta <> 0 Then
            Forms(IdPanta).Panta.Msg1.Text = "Bancos y días de pago Clientes"
            Application.DoEvents()
        End If

        ' Bancos clientes
        If StrTratar_ttos = "S" Then

            ' Only customers whose payment method description contains GIRO get bank details.
            DsTabAnt = Datos.Sel("SELECT * FROM CLI WHERE FPACLI IN (SELECT CODFPA FROM FPA WHERE DESFPA LIKE '%GIRO%')")

            ' Bank entity codes. At least one ENT row is needed when any GIRO customer exists,
            ' since the row count is a Mod divisor.
            DsTab4 = Datos.Sel("SELECT CODENT FROM ENT")

            ' Only customers with a GIRO payment method are loaded, so all others keep their bank
            ' fields.
            For Each DrTabAnt In DsTabAnt.Tables(0).Rows

                ' Half of these customers get 0, the rest 15 or 30.
                DrTabAnt("D1PCLI") = Get_Campos("0|0|15|30")(1 + ObjRnd.Next Mod 4)

                DrTabAnt("ENTCLI") = DsTab4.Tables(0).Rows(ObjRnd.Next Mod DsTab4.Tables(0).Rows.Count).Item(0)

                ' formato pads short random numbers, so 57 becomes "0057"; the account is padded
                ' to ten digits the same way.
                DrTabAnt("SUCCLI") = formato(Mid(ObjRnd.Next, 1, 4), "0000")

                ' Random.Next has at most ten digits, so Mid keeps the whole number, and formato
                ' pads shorter ones to ten.
                DrTabAnt("CCBCLI") = formato(Mid(ObjRnd.Next, 1, 10), "0000000000")

                ' The check digits are computed from the entity, branch and account just set, so
                ' those must be assigned first.
                DrTabAnt("DIGCLI") = Version7.Bco_Dig(DrTabAnt("ENTCLI"), _
                                                      DrTabAnt("SUCCLI"), _
                                                      DrTabAnt("CCBCLI"))

                ' Writes the updated row with "S", like the other rewrites of rows that were read.
                Datos.Graba("CLI", DrTabAnt, "S")

            Next

        End If

        ' Al finalizar
        Forms(1).Panta.Procesa_Funcion("(FUN-CONTADORES=!P-ANO|0)")

        ' Runs after the counters are refreshed and before the economic and price recalculations,
        ' with IdPanta passed along.
        Version7.Comprobacion("S", "N", "S", "N", "N", "", IdPanta)

        If IdPanta <> 0 Then
            Forms(IdPanta).Panta.Msg1.Text = "Recálculo de datos económicos"
            Application.DoEvents()
        End If

        ' Uses the year in Par("ANO") and the unassigned At_Bloqueo.
        Version7.Recalcula_Datos_Economicos(Par("ANO"), "S", At_Bloqueo)

        ' The wide date range covers every document generated above, all dated in the current
        ' year.
        Version7.Recalcula_Precios("01/01/2000", "31/12/2050", "", "", IdPanta)

        ' ISNULL makes a line with no UPC compare as 0, so it is updated too. An article with a
        ' NULL UPCART leaves its lines unchanged. This runs after Recalcula_Precios.
        Datos.Sql("UPDATE DRC " & _
                  "SET UPCDRC = UPCART " & _
                  "FROM DRC INNER JOIN ART ON CODDRC = CODART " & _
                  "WHERE UPCART <> ISNULL(UPCDRC,0)")

        ' Same rule as for DRC, applied to DPC lines.
        Datos.Sql("UPDATE DPC " & _
                  "SET UPCDPC = UPCART " & _
                  "FROM DPC INNER JOIN ART ON CODDPC = CODART " & _
                  "WHERE UPCART <> ISNULL(UPCDPC,0)")

        ' Same rule for DAC lines, including those whose UPC was already copied when they were
        ' created.
        Datos.Sql("UPDATE DAC " & _
                  "SET UPCDAC = UPCART " & _
                  "FROM DAC INNER JOIN ART ON CODDAC = CODART " & _
                  "WHERE UPCART <> ISNULL(UPCDAC,0)")

        ' DFC lines get the same update, although this routine creates none.
        Datos.Sql("UPDATE DFC " & _
                  "SET UPCDFC = UPCART " & _
                  "FROM DFC INNER JOIN ART ON CODDFC = CODART " & _
                  "WHERE UPCART <> ISNULL(UPCDFC,0)")

        ' Constraints come back before triggers, the reverse of the order in which they were
        ' switched off.
        Version7.Restricciones(True, False, "")

        Version7.Triggers(True, "")

        Cursor.Current = Cursors.Arrow

        ' Shown after every run that got past the company check and the confirmation, whatever the
        ' flag.
        MsgBox("Datos de demostración generados")

    End Sub

End Module
