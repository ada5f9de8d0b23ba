' Keeps a document header's status in step with its detail lines, and fills the form's monthly
' statistics boxes for one year. Graba_Docu_Tyc reads the header through Datos.Get_Cab_Tyc and
' probes the detail table with SQL built by string concatenation. It writes status X or A back
' with Datos.Graba and copies that status into the header's status text box when the form has one.
' Muestra_Meses zeroes a block of monthly boxes, then copies values from M01, M02 or M03 into
' them, computing differences for articles. Both methods rely on Es_Numero to vet values that go
' unquoted into SQL.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports Prinerex.Comun_Publico


Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Recomputes the status of one document header from its detail lines. Only headers in status P
    ''' or A of documents of type PED can change: all lines fully covered makes X, some line still
    ''' open with any nonzero S makes A. Eor picks which header/detail table pair is used.
    ''' </summary>
    Private Sub Graba_Docu_Tyc(ByVal Doc As String, ByVal Tip As String, ByVal Ser As String, ByVal Num As String, ByVal Eor As String)

        Dim Ds As DataSet
        Dim DsC As DataSet = Nothing
        Dim Error1 As Boolean
        Dim Cab_Tyc As String
        Dim Det_Tyc As String

        ' Eor "E" selects the CDCTC/DDCTC pair and any other value selects CDPTC/DDPTC. Every
        ' column name is a prefix plus the table name, e.g. "EST" & "CDCTC" gives ESTCDCTC.
        If Eor = "E" Then
            Cab_Tyc = "CDCTC"
            Det_Tyc = "DDCTC"
        Else
            Cab_Tyc = "CDPTC"
            Det_Tyc = "DDPTC"
        End If

        ' Num is appended to the WHERE clauses without quotes, so it must parse as a Long;
        ' otherwise the method returns without reading or writing anything.
        If Not Es_Numero(Num) Then Return

        Ds = Datos.Get_Cab_Tyc(Error1, Doc, Tip, Ser, Num, Eor, "*", False)
        ' On a read error the method stops here; from this point the code reads row 0 of the first
        ' table as the header.
        If Error1 Then Return
        ' Headers in any status other than P or A, such as one already in X, are left untouched.
        If Not (Ds.Tables(0).Rows(0)("EST" & Cab_Tyc) = "P" Or Ds.Tables(0).Rows(0)("EST" & Cab_Tyc) = "A") Then Return

        ' For other document types nothing is queried and the method only releases the header
        ' DataSet.
        If Doc = "PED" Then
            ' Returns the lines where at least one of the twenty C/S pairs has C greater than S. A
            ' line with C01=5, S01=5 and every other pair 0 is not returned; one with C01=5, S01=3
            ' is. Doc, Tip and Ser have quotes doubled, while Num was already checked as an
            ' integer.
            Dim Sql As String = "SELECT DOC" & Det_Tyc & " FROM " & Det_Tyc & " WHERE NOT ( " &
                                "C01" & Det_Tyc & " <= S01" & Det_Tyc & " AND " &
                                "C02" & Det_Tyc & " <= S02" & Det_Tyc & " AND " &
                                "C03" & Det_Tyc & " <= S03" & Det_Tyc & " AND " &
                                "C04" & Det_Tyc & " <= S04" & Det_Tyc & " AND " &
                                "C05" & Det_Tyc & " <= S05" & Det_Tyc & " AND " &
                                "C06" & Det_Tyc & " <= S06" & Det_Tyc & " AND " &
                                "C07" & Det_Tyc & " <= S07" & Det_Tyc & " AND " &
                                "C08" & Det_Tyc & " <= S08" & Det_Tyc & " AND " &
                                "C09" & Det_Tyc & " <= S09" & Det_Tyc & " AND " &
                                "C10" & Det_Tyc & " <= S10" & Det_Tyc & " AND " &
                                "C11" & Det_Tyc & " <= S11" & Det_Tyc & " AND " &
                                "C12" & Det_Tyc & " <= S12" & Det_Tyc & " AND " &
                                "C13" & Det_Tyc & " <= S13" & Det_Tyc & " AND " &
                                "C14" & Det_Tyc & " <= S14" & Det_Tyc & " AND " &
                                "C15" & Det_Tyc & " <= S15" & Det_Tyc & " AND " &
                                "C16" & Det_Tyc & " <= S16" & Det_Tyc & " AND " &
                                "C17" & Det_Tyc & " <= S17" & Det_Tyc & " AND " &
                                "C18" & Det_Tyc & " <= S18" & Det_Tyc & " AND " &
                                "C19" & Det_Tyc & " <= S19" & Det_Tyc & " AND " &
                                "C20" & Det_Tyc & " <= S20" & Det_Tyc &
                                " ) " &
                                " AND DOC" & Det_Tyc & " = " & "'" & Replace(Doc, "'", "''") & "'" &
                                " AND TIP" & Det_Tyc & " = " & "'" & Replace(Tip, "'", "''") & "'" &
                                " AND SER" & Det_Tyc & " = " & "'" & Replace(Ser, "'", "''") & "'" &
                                " AND NUM" & Det_Tyc & " = " & Num

            DsC = Datos.Sel(Sql, "", "", False, False, "", "", False)

            ' No rows means either every line has each C no greater than its S, or the document
            ' has no lines at all. The next query tells these two cases apart.
            If DsC.Tables(0).Rows.Count = 0 Then
                Sql = "SELECT DOC" & Det_Tyc & " FROM " & Det_Tyc & " WHERE " &
                                " DOC" & Det_Tyc & " = " & "'" & Replace(Doc, "'", "''") & "'" &
                                " AND TIP" & Det_Tyc & " = " & "'" & Replace(Tip, "'", "''") & "'" &
                                " AND SER" & Det_Tyc & " = " & "'" & Replace(Ser, "'", "''") & "'" &
                                " AND NUM" & Det_Tyc & " = " & Num
                ' Plain existence check on the document's lines, with no C/S condition.
                DsC = Datos.Sel(Sql, "", "", False, False, "", "", False)
                ' Only a document that really has lines is moved to X; a document without lines
                ' keeps its status.
                If DsC.Tables(0).Rows.Count > 0 Then
                    Ds.Tables(0).Rows(0)("EST" & Cab_Tyc & "") = "X"
                    Datos.Graba(Cab_Tyc, Ds.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                    ' The text box and the message are updated only when the form has an EST box
                    ' for this header table. The header is saved whether or not the box exists.
                    If Existe_Texto("EST" & Cab_Tyc) Then
                        Texto("EST" & Cab_Tyc).Text = "X"
                        MsgBox("El documento pasó a estado X por estar todas sus líneas enlazadas")
                    End If
                End If

            Else

                ' Reached when some line still has a C above its S. This asks whether any line has
                ' any nonzero S value at all.
                Sql = "SELECT DOC" & Det_Tyc & " FROM " & Det_Tyc & " WHERE " &
                       "( " &
                                "S01" & Det_Tyc & " <> 0 OR " &
                                "S02" & Det_Tyc & " <> 0 OR " &
                                "S03" & Det_Tyc & " <> 0 OR " &
                                "S04" & Det_Tyc & " <> 0 OR " &
                                "S05" & Det_Tyc & " <> 0 OR " &
                                "S06" & Det_Tyc & " <> 0 OR " &
                                "S07" & Det_Tyc & " <> 0 OR " &
                                "S08" & Det_Tyc & " <> 0 OR " &
                                "S09" & Det_Tyc & " <> 0 OR " &
                                "S10" & Det_Tyc & " <> 0 OR " &
                                "S11" & Det_Tyc & " <> 0 OR " &
                                "S12" & Det_Tyc & " <> 0 OR " &
                                "S13" & Det_Tyc & " <> 0 OR " &
                                "S14" & Det_Tyc & " <> 0 OR " &
                                "S15" & Det_Tyc & " <> 0 OR " &
                                "S16" & Det_Tyc & " <> 0 OR " &
                                "S17" & Det_Tyc & " <> 0 OR " &
                                "S18" & Det_Tyc & " <> 0 OR " &
                                "S19" & Det_Tyc & " <> 0 OR " &
                                "S20" & Det_Tyc & " <> 0" &
                                " ) " &
                                " AND DOC" & Det_Tyc & " = " & "'" & Replace(Doc, "'", "''") & "'" &
                                " AND TIP" & Det_Tyc & " = " & "'" & Replace(Tip, "'", "''") & "'" &
                                " AND SER" & Det_Tyc & " = " & "'" & Replace(Ser, "'", "''") & "'" &
                                " AND NUM" & Det_Tyc & " = " & Num

                DsC = Datos.Sel(Sql, "", "", False, False, "", "", False)
                ' When no line has a nonzero S, the header keeps its current status (P stays P).
                ' Otherwise P becomes A, and an A header is rewritten with the same value.
                If DsC.Tables(0).Rows.Count > 0 Then                   'Alguna linea saldo.
                    Ds.Tables(0).Rows(0)("EST" & Cab_Tyc & "") = "A"
                    Datos.Graba(Cab_Tyc, Ds.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                    If Existe_Texto("EST" & Cab_Tyc) Then Texto("EST" & Cab_Tyc).Text = "A"
                End If

            End If

        End If

        ' DsC is still Nothing when Doc is not PED, so the check avoids disposing a DataSet that
        ' was never created.
        If DsC IsNot Nothing Then
            DsC.Dispose()
            DsC = Nothing
        End If
        If Ds IsNot Nothing Then
            Ds.Dispose()
            Ds = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Shows one year of monthly figures for the record identified by Cod. Fichero selects the
    ''' source: ART reads M01, CLI reads M02 and PRO reads M03. Act_Ant is a suffix for the article
    ''' box names, so two sets of boxes can be filled by separate calls.
    ''' </summary>
    Private Sub Muestra_Meses(ByVal Año As String, ByVal Cod As String, ByVal Fichero As String,
                              ByVal Act_Ant As String)

        Dim i As Short
        Dim Ds As DataSet = Nothing
        Dim Dr As DataRow

        ' Article codes are quoted in the SQL and need not be numeric. Client and supplier codes
        ' go in unquoted, so they must parse as integers.
        If Fichero = "ART" Then
            If Nada(Año, True) Or Nada(Cod, False) Then Return
        Else
            If Nada(Año, True) Or Nada(Cod, True) Then Return
            If Not Es_Numero(Cod) Then Return
        End If

        ' Año is concatenated unquoted into every query below, hence the numeric check.
        If Not Es_Numero(Año) Then Return

        ' While the form's Buscando flag is set, the boxes are left as they are.
        If Buscando Then Return

        Select Case Fichero
            ' Every box is set to Cero first, so a year with no M01 row shows zeros instead of the
            ' previous record's figures.
            Case "ART"
                Texto("UC01" & Act_Ant).Text = Cero
                Texto("UC02" & Act_Ant).Text = Cero
                Texto("UC03" & Act_Ant).Text = Cero
                Texto("UC04" & Act_Ant).Text = Cero
                Texto("UC05" & Act_Ant).Text = Cero
                Texto("UC06" & Act_Ant).Text = Cero
                Texto("UC07" & Act_Ant).Text = Cero
                Texto("UC08" & Act_Ant).Text = Cero
                Texto("UC09" & Act_Ant).Text = Cero
                Texto("UC10" & Act_Ant).Text = Cero
                Texto("UC11" & Act_Ant).Text = Cero
                Texto("UC12" & Act_Ant).Text = Cero

                Texto("UV01" & Act_Ant).Text = Cero
                Texto("UV02" & Act_Ant).Text = Cero
                Texto("UV03" & Act_Ant).Text = Cero
                Texto("UV04" & Act_Ant).Text = Cero
                Texto("UV05" & Act_Ant).Text = Cero
                Texto("UV06" & Act_Ant).Text = Cero
                Texto("UV07" & Act_Ant).Text = Cero
                Texto("UV08" & Act_Ant).Text = Cero
                Texto("UV09" & Act_Ant).Text = Cero
                Texto("UV10" & Act_Ant).Text = Cero
                Texto("UV11" & Act_Ant).Text = Cero
                Texto("UV12" & Act_Ant).Text = Cero

                Texto("UCV01" & Act_Ant).Text = Cero
                Texto("UCV02" & Act_Ant).Text = Cero
                Texto("UCV03" & Act_Ant).Text = Cero
                Texto("UCV04" & Act_Ant).Text = Cero
                Texto("UCV05" & Act_Ant).Text = Cero
                Texto("UCV06" & Act_Ant).Text = Cero
                Texto("UCV07" & Act_Ant).Text = Cero
                Texto("UCV08" & Act_Ant).Text = Cero
                Texto("UCV09" & Act_Ant).Text = Cero
                Texto("UCV10" & Act_Ant).Text = Cero
                Texto("UCV11" & Act_Ant).Text = Cero
                Texto("UCV12" & Act_Ant).Text = Cero

                ' The PC/PV/PCV group has no suffixed boxes. It is reset and filled only when
                ' Act_Ant is empty, and a call with a suffix leaves it unchanged.
                If Act_Ant = "" Then
                    Texto("PC01").Text = Cero
                    Texto("PC02").Text = Cero
                    Texto("PC03").Text = Cero
                    Texto("PC04").Text = Cero
                    Texto("PC05").Text = Cero
                    Texto("PC06").Text = Cero
                    Texto("PC07").Text = Cero
                    Texto("PC08").Text = Cero
                    Texto("PC09").Text = Cero
                    Texto("PC10").Text = Cero
                    Texto("PC11").Text = Cero
                    Texto("PC12").Text = Cero

                    Texto("PV01").Text = Cero
                    Texto("PV02").Text = Cero
                    Texto("PV03").Text = Cero
                    Texto("PV04").Text = Cero
                    Texto("PV05").Text = Cero
                    Texto("PV06").Text = Cero
                    Texto("PV07").Text = Cero
                    Texto("PV08").Text = Cero
                    Texto("PV09").Text = Cero
                    Texto("PV10").Text = Cero
                    Texto("PV11").Text = Cero
                    Texto("PV12").Text = Cero

                    Texto("PCV01").Text = Cero
                    Texto("PCV02").Text = Cero
                    Texto("PCV03").Text = Cero
                    Texto("PCV04").Text = Cero
                    Texto("PCV05").Text = Cero
                    Texto("PCV06").Text = Cero
                    Texto("PCV07").Text = Cero
                    Texto("PCV08").Text = Cero
                    Texto("PCV09").Text = Cero
                    Texto("PCV10").Text = Cero
                    Texto("PCV11").Text = Cero
                    Texto("PCV12").Text = Cero
                End If

                Texto("IC01" & Act_Ant).Text = Cero
                Texto("IC02" & Act_Ant).Text = Cero
                Texto("IC03" & Act_Ant).Text = Cero
                Texto("IC04" & Act_Ant).Text = Cero
                Texto("IC05" & Act_Ant).Text = Cero
                Texto("IC06" & Act_Ant).Text = Cero
                Texto("IC07" & Act_Ant).Text = Cero
                Texto("IC08" & Act_Ant).Text = Cero
                Texto("IC09" & Act_Ant).Text = Cero
                Texto("IC10" & Act_Ant).Text = Cero
                Texto("IC11" & Act_Ant).Text = Cero
                Texto("IC12" & Act_Ant).Text = Cero

                Texto("IV01" & Act_Ant).Text = Cero
                Texto("IV02" & Act_Ant).Text = Cero
                Texto("IV03" & Act_Ant).Text = Cero
                Texto("IV04" & Act_Ant).Text = Cero
                Texto("IV05" & Act_Ant).Text = Cero
                Texto("IV06" & Act_Ant).Text = Cero
                Texto("IV07" & Act_Ant).Text = Cero
                Texto("IV08" & Act_Ant).Text = Cero
                Texto("IV09" & Act_Ant).Text = Cero
                Texto("IV10" & Act_Ant).Text = Cero
                Texto("IV11" & Act_Ant).Text = Cero
                Texto("IV12" & Act_Ant).Text = Cero

                Texto("ICV01" & Act_Ant).Text = Cero
                Texto("ICV02" & Act_Ant).Text = Cero
                Texto("ICV03" & Act_Ant).Text = Cero
                Texto("ICV04" & Act_Ant).Text = Cero
                Texto("ICV05" & Act_Ant).Text = Cero
                Texto("ICV06" & Act_Ant).Text = Cero
                Texto("ICV07" & Act_Ant).Text = Cero
                Texto("ICV08" & Act_Ant).Text = Cero
                Texto("ICV09" & Act_Ant).Text = Cero
                Texto("ICV10" & Act_Ant).Text = Cero
                Texto("ICV11" & Act_Ant).Text = Cero
                Texto("ICV12" & Act_Ant).Text = Cero

                ' Selects the M01 rows for this year and article; the article code has its quotes
                ' doubled.
                Ds = Datos.Sel("SELECT * FROM M01 WHERE ANOM01 = " & Año & " AND ARTM01 = " & "'" & Replace(Cod, "'", "''") & "'", "", "", False, False, "", "", False)

                For Each Dr In Ds.Tables(0).Rows
                    ' QuitarNulos runs on each row before the subtractions below read its values.
                    ' The CLI and PRO branches do not call it.
                    QuitarNulos(Dr, True, False, "")

                    ' i = 1 to 12 becomes the column suffix "01".."12". For example, i = 3 reads
                    ' UC03M01, UV03M01, IC03M01 and IV03M01.
                    For i = 1 To 12
                        Asigna_y_Edita(Texto("UC" & Format(i, "00" & Act_Ant)), Dr("UC" & Format(i, "00") & "M01"))
                        Asigna_y_Edita(Texto("UV" & Format(i, "00" & Act_Ant)), Dr("UV" & Format(i, "00") & "M01"))

                        If Act_Ant = "" Then
                            Asigna_y_Edita(Texto("PC" & Format(i, "00")), Dr("PC" & Format(i, "00") & "M01"))
                            Asigna_y_Edita(Texto("PV" & Format(i, "00")), Dr("PV" & Format(i, "00") & "M01"))
                        End If

                        Asigna_y_Edita(Texto("IC" & Format(i, "00" & Act_Ant)), Dr("IC" & Format(i, "00") & "M01"))
                        Asigna_y_Edita(Texto("IV" & Format(i, "00" & Act_Ant)), Dr("IV" & Format(i, "00") & "M01"))

                        ' The UCV box gets UV minus UC for the month. With UV03M01 = 120 and
                        ' UC03M01 = 80, UCV03 receives 40.
                        Asigna_y_Edita(Texto("UCV" & Format(i, "00" & Act_Ant)),
                                       Dr("UV" & Format(i, "00") & "M01") - Dr("UC" & Format(i, "00") & "M01"))

                        ' PV minus PC, filled only when the P group is in use (Act_Ant empty).
                        If Act_Ant = "" Then Asigna_y_Edita(Texto("PCV" & Format(i, "00")),
                                                        Dr("PV" & Format(i, "00") & "M01") - Dr("PC" & Format(i, "00") & "M01"))
                        ' IV minus IC for the month, filled for every suffix.
                        Asigna_y_Edita(Texto("ICV" & Format(i, "00" & Act_Ant)),
                                      Dr("IV" & Format(i, "00") & "M01") - Dr("IC" & Format(i, "00") & "M01"))
                    Next
                Next

            ' Copies the twelve IV columns of M02 (01 to 12) into the twelve VEN boxes in order,
            ' after zeroing those boxes.
            Case "CLI"
                Texto("VENENE").Text = Cero
                Texto("VENFEB").Text = Cero
                Texto("VENMAR").Text = Cero
                Texto("VENABR").Text = Cero
                Texto("VENMAY").Text = Cero
                Texto("VENJUN").Text = Cero
                Texto("VENJUL").Text = Cero
                Texto("VENAGO").Text = Cero
                Texto("VENSEP").Text = Cero
                Texto("VENOCT").Text = Cero
                Texto("VENNOV").Text = Cero
                Texto("VENDIC").Text = Cero

                ' Cod has already passed the numeric check for this branch, so it goes in
                ' unquoted.
                Ds = Datos.Sel("SELECT * FROM M02 WHERE ANOM02 = " & Año & " AND CLIM02 = " & Cod, "", "", False, False, "", "", False)

                ' Each row overwrites the same twelve boxes, so with several rows the last one
                ' written stays on screen.
                For Each Dr In Ds.Tables(0).Rows
                    Asigna_y_Edita(Texto("VENENE"), Dr("IV01M02"))
                    Asigna_y_Edita(Texto("VENFEB"), Dr("IV02M02"))
                    Asigna_y_Edita(Texto("VENMAR"), Dr("IV03M02"))
                    Asigna_y_Edita(Texto("VENABR"), Dr("IV04M02"))
                    Asigna_y_Edita(Texto("VENMAY"), Dr("IV05M02"))
                    Asigna_y_Edita(Texto("VENJUN"), Dr("IV06M02"))
                    Asigna_y_Edita(Texto("VENJUL"), Dr("IV07M02"))
                    Asigna_y_Edita(Texto("VENAGO"), Dr("IV08M02"))
                    Asigna_y_Edita(Texto("VENSEP"), Dr("IV09M02"))
                    Asigna_y_Edita(Texto("VENOCT"), Dr("IV10M02"))
                    Asigna_y_Edita(Texto("VENNOV"), Dr("IV11M02"))
                    Asigna_y_Edita(Texto("VENDIC"), Dr("IV12M02"))
                Next

            ' Reuses the same twelve VEN boxes as CLI, filled from the IC columns of M03 instead
            ' of IV.
            Case "PRO"
                Texto("VENENE").Text = Cero
                Texto("VENFEB").Text = Cero
                Texto("VENMAR").Text = Cero
                Texto("VENABR").Text = Cero
                Texto("VENMAY").Text = Cero
                Texto("VENJUN").Text = Cero
                Texto("VENJUL").Text = Cero
                Texto("VENAGO").Text = Cero
                Texto("VENSEP").Text = Cero
                Texto("VENOCT").Text = Cero
                Texto("VENNOV").Text = Cero
                Texto("VENDIC").Text = Cero

                Ds = Datos.Sel("SELECT * FROM M03 WHERE ANOM03 = " & Año & " AND PROM03 = " & Cod, "", "", False, False, "", "", False)

                For Each Dr In Ds.Tables(0).Rows
                    Asigna_y_Edita(Texto("VENENE"), Dr("IC01M03"))
                    Asigna_y_Edita(Texto("VENFEB"), Dr("IC02M03"))
                    Asigna_y_Edita(Texto("VENMAR"), Dr("IC03M03"))
                    Asigna_y_Edita(Texto("VENABR"), Dr("IC04M03"))
                    Asigna_y_Edita(Texto("VENMAY"), Dr("IC05M03"))
                    Asigna_y_Edita(Texto("VENJUN"), Dr("IC06M03"))
                    Asigna_y_Edita(Texto("VENJUL"), Dr("IC07M03"))
                    Asigna_y_Edita(Texto("VENAGO"), Dr("IC08M03"))
                    Asigna_y_Edita(Texto("VENSEP"), Dr("IC09M03"))
                    Asigna_y_Edita(Texto("VENOCT"), Dr("IC10M03"))
                    Asigna_y_Edita(Texto("VENNOV"), Dr("IC11M03"))
                    Asigna_y_Edita(Texto("VENDIC"), Dr("IC12M03"))
                Next
        End Select

        ' Releases the DataSet filled by whichever of the three branches ran.
        Ds.Dispose()
        Ds = Nothing
    End Sub

    ''' <summary>
    ''' True only for a non-null string that parses as a Long under the invariant culture with
    ''' NumberStyles.Integer. Leading and trailing spaces and a leading sign are accepted, so " -5"
    ''' passes. "1.5", an empty string and values beyond the Long range return False. Callers use it
    ''' to guard values placed unquoted into SQL.
    ''' </summary>
    Private Shared Function Es_Numero(ByVal Valor As String) As Boolean
        Dim N As Long
        If Valor Is Nothing Then Return False
        Return Long.TryParse(Valor, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, N)
    End Function

End Class
