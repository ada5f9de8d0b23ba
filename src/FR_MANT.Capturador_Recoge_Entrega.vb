' Imports a batch from a handheld capturer in two ways, sharing the same pattern: optionally run
' an external transfer program, wait (with a retry prompt) for CAP-STO.TXT, read it line by line,
' split each line into fields, then delete the file. Capturador_Excel writes code/value pairs into
' a new Excel workbook saved as CAPTURADOR.XLS and opened visibly. Recoge_Entrega first saves
' pending grid edits, then posts each pair as a line of the DEN detail grid. Both read through
' file number 1, so it must not already be open elsewhere when either runs.
Partial Public Class FR_MANT
    Inherits Form

    Private Sub Capturador_Excel()
        Dim s, lp, campos2() As String
        Dim appEXCEL As Microsoft.Office.Interop.Excel.Application
        Dim libroEXCEL As Microsoft.Office.Interop.Excel.Workbook
        Dim miHOJA As Microsoft.Office.Interop.Excel.Worksheet
        Dim f As Integer

        Dim pc As String
        ' CAPCOM is the COM port handed to ptcomm3; when Nada flags it, port 2 is used.
        pc = Par("CAPCOM")
        If Nada(pc, False) Then pc = "2"

        Dim fichero As String

        fichero = Glo_Path & "CAPTURADOR.XLS"

        appEXCEL = New Microsoft.Office.Interop.Excel.Application
        libroEXCEL = appEXCEL.Workbooks.Add

        miHOJA = libroEXCEL.ActiveSheet


        f = 0
        ' f is the worksheet row: the header takes row 1, so the first accepted record lands in
        ' row 2.
        f = f + 1
        appEXCEL.Cells(f, 1) = "CODIGO"
        appEXCEL.Cells(f, 2) = "VALOR"
        lp = Par("CAPTIP")
        ' CAPTIP picks the capturer: "1" runs ptcomm3 (skipped for MELLENIA), "2" runs IR_Read,
        ' "PRUEBAS" runs nothing and only parses tab-separated lines.
        If lp = "1" AndAlso Not Empresa("MELLENIA") Then
            If Existe_fic(AppDrive & "\jgplus5\ptcomm3.exe", True) Then
                ' Shell waits with no timeout, so the output file is checked only after the
                ' transfer program exits.
                Shell(AppDrive & "\jgplus5\ptcomm3 /exit /comport:" & pc & " /ptaddr:A /batch:" & AppDrive & "\wsofys-7\PT600REC.TXT", AppWinStyle.MinimizedNoFocus, True, -1)
            Else
                If Existe_fic(AppDrive & "\jgplus5\ptcomm.exe", False) Then
                    ' When only ptcomm.exe exists it is copied to ptcomm3.exe; this run transfers
                    ' nothing and goes straight to waiting for the file.
                    FileCopy(AppDrive & "\jgplus5\ptcomm.exe", AppDrive & "\jgplus5\ptcomm3.exe")
                    MsgBox("Ha sido configurado ptcomm.exe. Inténtelo de nuevo.")
                End If
            End If
        End If

        If lp = "2" Then
            Shell(AppDrive & "\Archivos de programa\Metrologic Instruments\Scanpal 2\IR Utilities\IR_Read", AppWinStyle.MinimizedNoFocus, True, -1)
        End If
        ' If the user declines a retry, the file check below is skipped and the workbook is saved
        ' with the header row only.
        Do
            Espera_Archivo(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        Loop Until Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", True) OrElse MsgBoxResult.Yes <> MsgBox("(" & Glo_Catalogo & ")" & " ¿Desea reintentar?", MsgBoxStyle.YesNo)

        ' Any other CAPTIP leaves this one-element array in place, so the UBound test rejects
        ' every line.
        ReDim campos2(0)

        If Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", False) Then
            FileOpen(1, AppDrive & "\WSOFYS-7\CAP-STO.TXT", OpenMode.Input)
            Try
            Do Until EOF(1)
                s = LineInput(1)
                ' A line with no tab is joined to the following line before splitting, e.g. "A12"
                ' then "\t5" becomes "A12\t5".
                If InStr(s, vbTab) = 0 AndAlso Not EOF(1) Then s = s & LineInput(1)
                s = Replace(s, Chr(14), "")
                If lp = "1" Then campos2 = Get_Campos_Tab(s)
                If lp = "2" Then campos2 = Get_Campos_Coma(s)
                If lp = "PRUEBAS" Then campos2 = Get_Campos_Tab(s)
                ' Field 1 holds the code and field 2 the value; shorter results are skipped.
                If UBound(campos2) >= 2 Then
                    Valor_00(Replace(campos2(2), ".", ","))
                    f = f + 1
                    appEXCEL.Cells(f, 1) = campos2(1)
                    appEXCEL.Cells(f, 2) = campos2(2)
                End If
            Loop
            Finally
            ' The file is closed even if parsing throws; Kill is then not reached, so the file
            ' remains for a later run.
            FileClose(1)
            End Try
            Kill(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        End If
        libroEXCEL.SaveAs(fichero)

        ' The workbook is reopened from the saved path after SaveAs.
        appEXCEL.Workbooks.Open(fichero)
        appEXCEL.Visible = True

    End Sub


    Private Sub Recoge_Entrega()

        Dim campos(), s As String
        Dim pc As String, lot As String, can As Double, mult As Short, dim1, dim2 As String
        Dim tab As DataSet
        Dim pr As Short
        Dim b As Boolean
        Dim den As Double

        dim1 = "" : lot = "" : dim2 = ""

        pc = Par("CAPCOM")
        If Nada(pc, False) Then pc = "2"
        ' Here the transfer program runs only for MELLENIA, the reverse of the test in
        ' Capturador_Excel.
        If Empresa("MELLENIA") Then
            If Existe_fic(AppDrive & "\jgplus5\ptcomm3.exe", True) Then
                Shell(AppDrive & "\jgplus5\ptcomm3 /exit /comport:" & pc & " /ptaddr:A /batch:" & AppDrive & "\wsofys-7\PT600REC.TXT", AppWinStyle.MinimizedNoFocus, True, -1)
            Else
                If Existe_fic(AppDrive & "\jgplus5\ptcomm.exe", False) Then
                    FileCopy(AppDrive & "\jgplus5\ptcomm.exe", AppDrive & "\jgplus5\ptcomm3.exe")
                    MsgBox("Ha sido configurado ptcomm.exe. Inténtelo de nuevo.")
                End If
            End If
        End If
        Do
            Espera_Archivo(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        Loop Until Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", True) OrElse MsgBoxResult.Yes <> MsgBox("(" & Glo_Catalogo & ")" & " ¿Desea reintentar?", MsgBoxStyle.YesNo)

        ' Pending grid edits are saved before any captured line is inserted.
        Graba_Grids("")

        If Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", False) Then
            FileOpen(1, AppDrive & "\WSOFYS-7\CAP-STO.TXT", OpenMode.Input)
            Try

            ' The current DEN row is saved, or cancelled if saving fails, before new lines are
            ' added.
            If Not Graba_Detalle(Gi("DEN"), True, True) Then Cancela_Detalle(Gi("DEN"), "")

            Do Until EOF(1)
                s = LineInput(1)
                If InStr(s, vbTab) = 0 AndAlso Not EOF(1) Then s = s & LineInput(1)
                s = Replace(s, Chr(14), "")
                campos = Get_Campos_Tab(s)
                If UBound(campos) >= 2 Then
                    ' The decimal point becomes a comma before conversion, e.g. "2.5" is read as
                    ' "2,5".
                    can = Valor_00(Replace(campos(2), ".", ","))
                    ' A nonzero quantity resets pr to 1 and the dimensions, and sets lot to a
                    ' single space.
                    If can <> 0 Then
                        pr = 1
                        dim1 = "" : lot = " " : dim2 = ""
                    End If
                    If Par("LOT") = "S" Then
                        If Par("LOTPUNT") <> "N" Then
                            ' With LOT=S and LOTPUNT not N, "ABC.L01" splits into article "ABC"
                            ' and lot "L01" (up to 20 characters); "ABC." gives lot " ".
                            mult = InStr(campos(1), ".")
                            If mult > 0 Then
                                lot = Trim(Mid(campos(1), mult + 1, 20))
                                campos(1) = Trim(Mid(campos(1), 1, mult - 1))
                                If lot = "" Then lot = " "
                            End If
                        End If
                    End If
                    If Not Glo_Tallas Then
                        Traduce_Codigo_Articulo(campos(1), dim1, lot, dim2, can, den, 0, pr)
                        tab = Get_Art_Codigos(b, campos(1), 0, "*", False, 0)
                        ' And binds tighter than Or, so this is (not found, code not blank, three
                        ' fields) Or (code empty and quantity zero).
                        If Not b And Not Nada(campos(1), False) And UBound(campos) >= 2 Or campos(1) = "" And can = 0 Then
                            If Not b Then
                                Inserta_Linea(Gi("DEN"))
                                ' Inserta_Linea leaves ARTDEN read-only for a while; events are
                                ' pumped until it can be written.
                                Do While Texto("ARTDEN").ReadOnly
                                    Application.DoEvents()
                                Loop
                                ' Code and description come from the first row returned by
                                ' Get_Art_Codigos.
                                Texto("ARTDEN").Text = tab.Tables(0).Rows(0)("CODART")
                                Texto("DESDEN").Text = tab.Tables(0).Rows(0)("DESART")
                                Texto("CANDEN").Text = can
                            End If
                            If Par("LOT") = "S" Then
                                If Existe_Texto("LOTDEN") Then
                                    Texto("LOTDEN").Text = lot
                                    ' A lot set here is marked "MAN" in WLOT.
                                    Texto("WLOT").Text = "MAN"
                                End If
                            End If
                            If Not Nada(dim2, False) Then Texto("CA2DEN").Text = dim2
                            If Not Graba_Detalle(Gi("DEN"), True, True) Then Cancela_Detalle(Gi("DEN"), "")

                        Else
                            MsgBox("AVISO: Código de artículo en blanco o no encontrado" & vbCrLf & "Artículo:" & campos(1))
                        End If

                    Else
                        ' When Glo_Tallas is set, the raw code is written straight into ARTDEN
                        ' with no article lookup.
                        Inserta_Linea(Gi("DEN"))
                        Do While Texto("ARTDEN").ReadOnly
                            Application.DoEvents()
                        Loop
                        Texto("ARTDEN").Text = campos(1)
                        can = Valor_00(Replace(campos(2), ".", ","))
                        Texto("CANDEN").Text = can
                        If Not Graba_Detalle(Gi("DEN"), True, True) Then Cancela_Detalle(Gi("DEN"), "")
                    End If
                End If
            Loop
            Finally
            FileClose(1)
            End Try
            Kill(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        End If
        ' A final new line is inserted after the import.
        Inserta_Linea(Gi("DEN"))
    End Sub

End Class
