' Imports one worksheet of a spreadsheet into a data table, one row at a time. Recoge_Fichero_Xls
' reads the sheet through Datos_Access.Excel_Ds and picks the target table from CargarEn or from
' the file name. It checks the sheet headers against a template row from Datos.New_row and against
' the columns of Clv.Tables for that table, and builds the column list strsql. Each sheet row is
' then cleaned, copied into a fresh row, given table-specific defaults and saved with Datos.Graba.
' No_Carga_Ram stays True for the whole loop, and Datos.Carga_Ram reloads the table once after it;
' every exit path after the opening Rarena call ends with Rnormal.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.IO.Ports
Imports SigPlusNET
Imports System.Drawing.Text
Imports MimeKit
Imports MailKit.Net.Imap
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports MailKit.Search
Imports System.Math
Imports System.Net.Sockets
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Net.Mail
Imports System.Management
Imports System.Security.Cryptography
Imports System.Net.Http

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form
#Region "Carga ficheros xls"
    ''' <summary>
    ''' Aviso set to "NOAVISA" turns off the column type warnings; HojaDatos is passed straight to
    ''' Excel_Ds to choose the sheet.
    ''' </summary>
    Public Sub Recoge_Fichero_Xls(Fichero As String, CargarEn As String, HojaDatos As String, Aviso As String)
        Dim Fila_P1 As DataRow
        Dim DsM As DataSet
        Dim strsql As String
        Dim Col_p1 As Short
        Dim Col_p2 As Short
        Dim NoCarga As Boolean
        Dim I1 As Integer
        Dim Letra As Short
        Dim Exito As Boolean
        Dim NomBre_Fich As String
        Dim Lista_Hoja As String
        Rarena()
        I1 = 0
        If CargarEn <> "" Then
            NomBre_Fich = CargarEn
        Else
            ' ".XLSX" is removed before ".XLS", because the reverse order would leave a stray "X".
            ' For example, ART_NUEVO.XLSX becomes ART_NUEVO, and the cut at the first underscore
            ' below leaves ART as the table name.
            NomBre_Fich = Replace(Replace(Nombre_Fichero(UCase(Fichero)), ".XLSX", ""), ".XLS", "")
            If InStr(NomBre_Fich, "_") > 0 Then
                NomBre_Fich = Mid(NomBre_Fich, 1, InStr(NomBre_Fich, "_") - 1)
            End If
        End If
        ' A Nothing result ends the import without a message, while a result with no tables is
        ' reported as a bad file.
        Dim BdImp As DataSet = Datos_Access.Excel_Ds(Fichero, HojaDatos, True)
        If BdImp Is Nothing Then
            Rnormal()
            Exit Sub
        End If
        If BdImp.Tables.Count = 0 Then
            MsgBox("Error en fichero excel : " & Fichero)
            Rnormal()
            Exit Sub
        End If
        ' This first row is used only to read the target table's schema; a new row replaces it for
        ' each sheet row inside the loop.
        Dim DrLor As DataRow = Datos.New_row(NomBre_Fich)
        If DrLor Is Nothing Then
            Rnormal()
            Exit Sub
        End If
        strsql = ""
        ' Trailing spaces are trimmed from the headers so that the IndexOf lookups below match the
        ' target column names exactly.
        For Col_p1 = 0 To BdImp.Tables(0).Columns.Count - 1
            BdImp.Tables(0).Columns(Col_p1).ColumnName = RTrim(BdImp.Tables(0).Columns(Col_p1).ColumnName)
        Next
        ' strsql collects, in the target table's column order, only the columns that also appear
        ' in the sheet. No type warning is shown when the target is Decimal or the sheet column is
        ' Double, so numeric sheet columns going into Decimal fields pass quietly.
        For Col_p1 = 0 To DrLor.Table.Columns.Count - 1
            If BdImp.Tables(0).Columns.IndexOf(DrLor.Table.Columns(Col_p1).ColumnName) <> -1 Then
                strsql = strsql & DrLor.Table.Columns(Col_p1).ColumnName & ","
                If Aviso <> "NOAVISA" And InStr(UCase(DrLor.Table.Columns(Col_p1).DataType.ToString), "DECIMAL") = 0 And InStr(UCase(BdImp.Tables(0).Columns(DrLor.Table.Columns(Col_p1).ColumnName).DataType.ToString), "DOUBLE") = 0 Then
                    If DrLor.Table.Columns(Col_p1).DataType.ToString <> BdImp.Tables(0).Columns(DrLor.Table.Columns(Col_p1).ColumnName).DataType.ToString Then
                        MsgBox("AVISO: El tipo de datos de la columna " & UCase(DrLor.Table.Columns(Col_p1).ColumnName) & " es " & vbCrLf & vbCrLf & DrLor.Table.Columns(DrLor.Table.Columns(Col_p1).ColumnName).DataType.ToString & vbCrLf & vbCrLf & "  y debería ser " & vbCrLf & vbCrLf & BdImp.Tables(0).Columns(DrLor.Table.Columns(Col_p1).ColumnName).DataType.ToString & vbCrLf & vbCrLf & "Se intentará cargar los datos con esta diferencia de tipos", MsgBoxStyle.Exclamation)
                    End If
                End If
            End If
        Next
        'Recorre las columnas del fichero las debe encontrar
        For Col_p1 = 0 To Clv.Tables(NomBre_Fich).Columns.Count - 1
            ' A missing column aborts the whole import before any row is written. The one
            ' exception is LOTARA for table ARA, where answering Yes adds LOTARA to the list
            ' anyway; No is the default button.
            If BdImp.Tables(0).Columns.IndexOf(Clv.Tables(NomBre_Fich).Columns(Col_p1).ColumnName) = -1 Then
                Lista_Hoja = ""
                For Col_p2 = 0 To BdImp.Tables(0).Columns.Count - 1
                    Lista_Hoja = Lista_Hoja & BdImp.Tables(0).Columns(Col_p2).ColumnName & ", "
                Next
                If NomBre_Fich = "ARA" And Clv.Tables(NomBre_Fich).Columns(Col_p1).ColumnName = "LOTARA" Then
                    If MsgBoxResult.Yes = MsgBox("AVISO IMPORTANTE: La columna " & Clv.Tables(NomBre_Fich).Columns(Col_p1).ColumnName & " debe estar en el fichero " & Fichero & vbCrLf & "La lista de campos detectada es :" & vbCrLf & Lista_Hoja & vbCrLf & "¿Desea continuar cargando el fichero igualmente?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
                        strsql = strsql & "LOTARA,"
                        Continue For
                    End If
                End If
                MsgBox("AVISO IMPORTANTE: La columna " & Clv.Tables(NomBre_Fich).Columns(Col_p1).ColumnName & " debe estar en el fichero " & Fichero & vbCrLf & "La lista de campos detectada es :" & vbCrLf & Lista_Hoja & vbCrLf & "Se interrumpirá el proceso")
                Rnormal()
                Exit Sub
            End If
        Next
        ' An empty strsql means no sheet header matched a target column, usually because the first
        ' row is not the header row.
        If Nada(strsql, False) Then
            MsgBox("AVISO: No se ha definido ninguna columna que pertenezca al fichero " & NomBre_Fich & vbCrLf & "La primera fila debe tener los nombres de los campos")
            Rnormal()
            Exit Sub
        End If
        ' Drops the trailing comma, so "CODART,DESART," becomes "CODART,DESART".
        strsql = Mid(strsql, 1, Len(strsql) - 1)
        ' GLOART, FECDF1 and FECDF5 are filled in the row loop even when the sheet lacks them, so
        ' they must be in the column list handed to Graba.
        If NomBre_Fich = "ART" And Par("LOT") = "S" Then
            If InStr(UCase(strsql), "GLOART") = 0 Then
                strsql = strsql & ",GLOART"
            End If
        End If
        If NomBre_Fich = "DF1" Then
            If InStr(UCase(strsql), "FECDF1") = 0 Then
                strsql = strsql & ",FECDF1"
            End If
        End If
        If NomBre_Fich = "DF5" Then
            If InStr(UCase(strsql), "FECDF5") = 0 Then
                strsql = strsql & ",FECDF5"
            End If
        End If
        strsql = Replace(strsql, " ", "")
        ' This stays True until the loop ends, and the table is then reloaded a single time at the
        ' end instead of after each saved row.
        No_Carga_Ram = True
        For Each Fila_P1 In BdImp.Tables(0).Rows
            I1 += 1
            Dim Asteriscos As Boolean
            QuitarNulos(Fila_P1, True, False, "")
            DrLor = Datos.New_row(NomBre_Fich)
            NoCarga = True
            For Col_p1 = 0 To DrLor.Table.Columns.Count - 1
                Asteriscos = False
                If Fila_P1.Table.Columns.IndexOf(DrLor.Table.Columns(Col_p1).ColumnName) <> -1 Then
                    If Nada(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), False) = False Then
                        If Len(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName)) > 0 Then
                            ' A value that starts or ends with an apostrophe has all its
                            ' apostrophes removed, so '0123 becomes 0123. For numeric columns, a
                            ' value left empty after the removal becomes 0.
                            If Mid(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), 1, 1) = "'" Or Mid(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), Len(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName)), 1) = "'" Then
                                Select Case DrLor.Table.Columns(Col_p1).DataType.ToString
                                    Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Byte"
                                        If Nada(Replace(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), "'", ""), False) Then
                                            Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName) = 0
                                        Else
                                            Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName) = Replace(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), "'", "")
                                        End If
                                    Case Else
                                        Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName) = Replace(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), "'", "")
                                End Select
                            End If
                        End If
                    Else
                        ' This branch handles sheet cells that Nada reports as empty. Numeric
                        ' targets get 0, DateTime cells are left unchanged, and every other type
                        ' goes through Valor.
                        Select Case DrLor.Table.Columns(Col_p1).DataType.ToString
                            Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Byte"
                                If Nada(Replace(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), "'", ""), False) Then
                                    Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName) = 0
                                Else
                                    Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName) = Replace(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), "'", "")
                                End If
                            Case "System.DateTime"
                                If Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName) Is DBNull.Value Or Nada(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), False) Then
                                Else
                                    Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName) = Replace(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), "'", "")
                                End If
                            Case Else
                                Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName) = Valor(Replace(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), "'", ""))
                        End Select
                    End If
                    ' Errors are trapped around the copy of a single column. A failed conversion
                    ' is shown as a warning further down and cleared, and the loop moves on to the
                    ' next column.
                    On Error Resume Next
                    If Asteriscos = False Then
                        If Nada(Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName), False) = False Then
                            DrLor(Col_p1) = Fila_P1(DrLor.Table.Columns(Col_p1).ColumnName)
                            If DrLor(Col_p1) IsNot DBNull.Value Then
                                ' String values longer than Lon_Campo for that column are cut to
                                ' that length; with a limit of 30, a 40-character value keeps its
                                ' first 30 characters.
                                If DrLor.Table.Columns(Col_p1).DataType.ToString = "System.String" And Len(DrLor(Col_p1)) > Lon_Campo(DrLor.Table.Columns(Col_p1).ColumnName) Then
                                    DrLor(Col_p1) = Mid(DrLor(Col_p1), 1, Lon_Campo(DrLor.Table.Columns(Col_p1).ColumnName))
                                End If
                            End If
                        End If
                    End If
                    ' NoCarga stays True only if every copied column holds "0", "" or a single
                    ' space.
                    If DrLor(Col_p1).ToString <> "0" And DrLor(Col_p1).ToString <> "" And DrLor(Col_p1).ToString <> " " Then
                        NoCarga = False
                    End If
                    If Err.Number <> 0 Then
                        MsgBox("AVISO: Columna " & DrLor.Table.Columns(Col_p1).ColumnName & " " & Err.Description)
                        Err.Clear()
                    End If
                    On Error GoTo 0
                End If
            Next
            ' When the sheet has a WEBDELART2 column, its text is appended to WEBDELART.
            If BdImp.Tables(0).Columns.IndexOf("WEBDELART2") <> -1 Then
                If Nada(Fila_P1("WEBDELART2"), False) = False Then
                    DrLor("WEBDELART") = Cadena(DrLor("WEBDELART")) & Cadena(Fila_P1("WEBDELART2"))
                End If
            End If
            ' Avisa_Error is set from NoCarga just before Graba runs for this row.
            If NoCarga Then
                Avisa_Error = False
            Else
                Avisa_Error = True
            End If
            ' When Empresa returns True for this flag, an ART row whose code already exists is
            ' skipped, but the progress title is still updated. The existence check uses the code
            ' exactly as it came from the sheet, before any shortening.
            If NomBre_Fich = "ART" Then
                If Empresa("GEDASV") Then
                    If Datos.Existe_Art(DrLor("CODART")) Then GoTo Siguiente
                    ' Codes longer than 15 characters lose "-", "/" and "." and are cut to 15.
                    ' ABC-123/456.7890XYZ becomes ABC1234567890XYZ (16 characters), then
                    ' ABC1234567890XY.
                    If Len(DrLor("CODART")) > 15 Then
                        Letra = 48
                        DrLor("CODART") = Replace(DrLor("CODART"), "-", "")
                        DrLor("CODART") = Replace(DrLor("CODART"), "/", "")
                        DrLor("CODART") = Replace(DrLor("CODART"), ".", "")
                        If Len(DrLor("CODART")) > 15 Then DrLor("CODART") = Mid(DrLor("CODART"), 1, 15)
                        Do
                            DsM = Datos.Sel("SELECT DESART FROM ART WHERE CODART = '" & Replace(DrLor("CODART").ToString, "'", "''") & "'", "", "", False, False, "", "", False)
                            ' A nonzero row count counts as True. If the code belongs to a row
                            ' with a different description, the 15th character is replaced by
                            ' Chr(48) ("0"), then "1" and so on, until the code is free or its
                            ' description matches.
                            If DsM.Tables(0).Rows.Count Then
                                If Cadena(DsM.Tables(0).Rows(0)("DESART")) <> Cadena(DrLor("DESART")) Then
                                    'Buscas un nombre nuevo
                                    DrLor("CODART") = Mid(DrLor("CODART"), 1, 14) & Chr(Letra)
                                    Letra += 1
                                Else
                                    Exit Do
                                End If
                            Else
                                Exit Do
                            End If
                        Loop
                    End If
                End If
            End If

            ' With the LOT parameter set, a LOTARA value of "0", such as one produced by the
            ' numeric cleanup, is stored as an empty string.
            If NomBre_Fich = "ARA" And Par("LOT") = "S" Then
                If Cadena(DrLor("LOTARA")) = "0" Then DrLor("LOTARA") = ""
            End If

            ' When the sheet has no GLOART column, the value of the existing ART row is kept, with
            ' NULL read as "N". A new article gets "N".
            If NomBre_Fich = "ART" And Par("LOT") = "S" Then
                If Fila_P1.Table.Columns.IndexOf("GLOART") = -1 Then
                    DsM = Datos.Sel("SELECT ISNULL(GLOART,'N') AS GLOART FROM ART WHERE CODART = '" & Replace(DrLor("CODART").ToString, "'", "''") & "'", "", "", False, False, "", "", False)
                    If DsM.Tables(0).Rows.Count > 0 Then
                        DrLor("GLOART") = DsM.Tables(0).Rows(0)("GLOART")
                    Else
                        DrLor("GLOART") = "N"
                    End If
                End If
            End If
            ' For DMO rows, a DESDMO that is missing or empty is filled from ART using CODDMO. If
            ' no article is found, a fixed "does not exist" text is stored.
            If NomBre_Fich = "DMO" Then
                Asteriscos = False
                If Fila_P1.Table.Columns.IndexOf("DESDMO") = -1 Then
                    Asteriscos = True
                Else
                    If Nada(Fila_P1("DESDMO"), False) = True Or Nada(Fila_P1("DESDMO"), True) = True Then
                        Asteriscos = True
                    End If
                End If
                If Asteriscos = True Then
                    DsM = Datos.Sel("SELECT DESART FROM ART WHERE CODART = '" & Replace(DrLor("CODDMO").ToString, "'", "''") & "'", "", "", False, False, "", "", False)
                    If DsM.Tables(0).Rows.Count > 0 Then
                        DrLor("DESDMO") = DsM.Tables(0).Rows(0)("DESART")
                    Else
                        DrLor("DESDMO") = "ARTÍCULO NO EXISTE"
                    End If
                End If

                Asteriscos = False
                If Fila_P1.Table.Columns.IndexOf("UPCDMO") = -1 Then
                    Asteriscos = True
                Else
                    If Nada(Fila_P1("UPCDMO"), True) = True Then
                        Asteriscos = True
                    End If
                End If
                If Asteriscos = True Then
                    ' UPCDMO is looked up in ARA by article, warehouse and lot. AORDMO goes into
                    ' the query without quotes because it is compared as a number; when no ARA row
                    ' matches, UPCDMO is set to 0.
                    DsM = Datos.Sel("SELECT UPCARA FROM ARA WHERE ARTARA = '" & Replace(DrLor("CODDMO").ToString, "'", "''") & "' AND ALMARA = " & DrLor("AORDMO") & " AND LOTARA = '" & Replace(DrLor("LOTDMO").ToString, "'", "''") & "'", "", "", False, False, "", "", False)
                    If DsM.Tables(0).Rows.Count > 0 Then
                        DrLor("UPCDMO") = DsM.Tables(0).Rows(0)("UPCARA")
                    Else
                        DrLor("UPCDMO") = 0
                    End If
                End If

            End If
            ' The date defaults to Glo_Hoy only when the sheet has no FECDF1 column at all; an
            ' empty cell in an existing column does not trigger it.
            If NomBre_Fich = "DF1" Then
                If Fila_P1.Table.Columns.IndexOf("FECDF1") = -1 Then
                    DrLor("FECDF1") = Glo_Hoy
                End If
            End If
            If NomBre_Fich = "DF5" Then
                If Fila_P1.Table.Columns.IndexOf("FECDF5") = -1 Then
                    DrLor("FECDF5") = Glo_Hoy
                End If
            End If
            If NomBre_Fich = "CLA" Then
                ' For CLA rows, an empty start value whose matching end value begins with "Z" is
                ' set to an empty string.
                If Nada(DrLor("SUICLA"), True) = True And UCase(Mid(DrLor("SUFCLA"), 1, 1)) = "Z" Then
                    DrLor("SUICLA") = ""
                End If
                If Nada(DrLor("CPAICLA"), True) = True And UCase(Mid(DrLor("CPAFCLA"), 1, 1)) = "Z" Then
                    DrLor("CPAICLA") = ""
                End If
            End If

            ' strsql limits the columns that Graba writes to those found in the sheet plus the
            ' ones added above.
            Datos.Graba(NomBre_Fich, DrLor, "", "", Exito, "", strsql, "", "", "")
Siguiente:
            ' The title shows the current row out of the total. DoEvents lets the form repaint
            ' during long imports.
            Titulo_Pantalla("Cargando " & NomBre_Fich & " Fila " & I1 & " de " & BdImp.Tables(0).Rows.Count)
            Application.DoEvents()
        Next Fila_P1
        No_Carga_Ram = False
        ' Reloads the whole table ("*") once, now that No_Carga_Ram is False again.
        Datos.Carga_Ram(NomBre_Fich, "*")
        ' When Empresa returns True for this flag and the table is DRC, the source file is copied
        ' to Glo_Path as DRC followed by today's yyMMdd and ".bak".
        If Empresa("XALOC") And NomBre_Fich = "DRC" Then
            FileCopy(Fichero, Glo_Path & "DRC" & Format(Date.Today, "yyMMdd") & ".bak")
        End If
        BdImp = Nothing
        Me.Titulo_Pantalla("")
        Rnormal()
    End Sub
#End Region
End Class
