' Shared helpers for dumping DataSets and DataTables to a message box and the Depura log, moving
' the company identity fields between globals and storage, building WHERE fragments from rows, and
' per-user setup. Graba_Lee_Maw moves the thirteen Glo_Emp* values to or from parameter rows EMP01
' to EMP13, and falls back to the FGEMAW.DAT text file when Par_Tab has no EMP01 column.
' Condicion_Row needs Clv to hold one table per column-name suffix, and reads SqlServer to choose
' the quoting style. Carga_Conf_Braletro seeds a user's CFGRAM rows from the ADMIN rows and adds
' them to Cfg. Graba_Odbc_Creando registers a BRALETRO ODBC source under the current user's
' registry hive, pointing at BRALETRO.MDB in Glo_Path.
Imports Microsoft.Win32
Imports System.Globalization


Partial Module Comun_Publico
    ''' <summary>
    ''' Glo_Path is joined straight onto file names such as FGEMAW.DAT and BRALETRO.MDB, so it must
    ''' already end with a path separator.
    ''' </summary>
    Public Glo_Path$, Glo_Usu$
    ''' <summary>
    ''' The thirteen company fields run in the same order as parameter codes EMP01 to EMP13 and as
    ''' the lines of FGEMAW.DAT.
    ''' </summary>
    Public Glo_Empresa$, Glo_Emp_sub$, Glo_Emp_cif$, Glo_Emp_dir$, Glo_Emp_cpo$, Glo_Emp_pob$, Glo_Emp_prv$, Glo_Emp_tel$, Glo_Emp_fax$, Glo_Emp_ema$, Glo_Emp_web$, Glo_Emp_re1$, Glo_Emp_re2$
    ''' <summary>
    ''' Shows only the first table of the DataSet; a DataSet with no tables makes Tables(0) throw.
    ''' </summary>
    Sub Muestra_Ds(Texto As String, Ds As DataSet)
        '04/04/06 
        Muestra_Tabla(Texto, Ds.Tables(0))
    End Sub
    Sub Muestra_Dataset(Texto As String, Ds As DataSet)
        '04-04-06
        For Each Dt As DataTable In Ds.Tables
            ' The index is zero-based, so the first table is titled "Tabla 0:" followed by Texto.
            Muestra_Tabla("Tabla " & Ds.Tables.IndexOf(Dt) & ":" & Texto, Dt)
        Next
    End Sub
    ''' <summary>
    ''' With Muestra_Filas_Columnas False, the values are run together with no column names,
    ''' separators or row headers, and the box title leaves out the table name.
    ''' </summary>
    Sub Muestra_Tabla(Texto As String, Dt As DataTable, Optional Muestra_Filas_Columnas As Boolean = True)
        '21-04-04
        Depura("MUESTRA TABLA " & Texto & "-" & Dt.TableName, False)
        Dim Cadena$ = ""
        Dim Row As DataRow
        Dim Col As DataColumn
        ' Fila starts at 0, counts rows shown, and doubles as the row label.
        Dim Fila As Int16
        For Each Row In Dt.Rows
            Depura("FILA : " & CInt(Fila) & " : ---------------------" & vbCr, False)
            If Muestra_Filas_Columnas Then Cadena = Cadena & "FILA : " & CInt(Fila) & " : ---------------------" & vbCr
            For Each Col In Dt.Columns
                ' Byte-array columns are skipped in both the log and the message box, because
                ' their text form is not readable.
                If Not Row(Col).GetType().ToString() = "System.Byte[]" Then
                    Depura("     " & Col.ColumnName & " = " & Row(Col), False)
                    If Muestra_Filas_Columnas Then
                        Cadena = Cadena & Col.ColumnName & " = " & Row(Col) & ";"
                    Else
                        Cadena = Cadena & Row(Col)
                    End If
                End If
            Next
            Cadena = Cadena & vbCr
            Fila = Fila + 1
            ' Fila reaches 101 after the 101st row, so at most 101 rows are shown. The "hay más"
            ' marker is added whenever a 101st row exists, even if it is the last one.
            If Fila > 100 Then
                Cadena = Cadena & " ..... hay más ....."
                Exit For
            End If
        Next
        If Muestra_Filas_Columnas Then
            MsgBox(Cadena, , Texto & "(" & Dt.TableName & ")")
        Else
            MsgBox(Cadena, , Texto)
        End If
    End Sub
    Public Clv As DataSet
    ''' <summary>
    ''' Gra_Lee "G" writes the globals to parameters; any other value reads them back. Modo only
    ''' affects the log text, where anything but "L" is logged as grabación.
    ''' </summary>
    Sub Graba_Lee_Maw(Gra_Lee$)
        '18-03-2020 Mantenido por compatibilidad para la importación y actualización de empresas sin solera
        '19-05-04
        Dim Modo$ = "lectura"
        If Gra_Lee = "L" Then
        Else
            Modo = "grabación"
        End If
        Depura("Acceso " & Modo & " a parámetros EMP* de empresa", False)
        If Gra_Lee = "G" Then
            ' Each of the thirteen blocks builds a fresh PAR row with its EMP code, the shared
            ' user XTODOS, a description and the global's value, then runs QuitarNulos before
            ' passing the row to Graba.
            Dim FilPar As DataRow = New_row("PAR")
            FilPar("CODPAR") = "EMP01"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Nombre de la Empresa"
            FilPar("VALPAR") = Glo_Empresa
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP02"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Subnombre de la Empresa"
            FilPar("VALPAR") = Glo_Emp_sub
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP03"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Cif de la empresa"
            FilPar("VALPAR") = Glo_Emp_cif
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP04"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Dirección de la empresa"
            FilPar("VALPAR") = Glo_Emp_dir
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP05"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Código postal de la empresa"
            FilPar("VALPAR") = Glo_Emp_cpo
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP06"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Población de la Empresa"
            FilPar("VALPAR") = Glo_Emp_pob
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP07"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Provincia de la Empresa"
            FilPar("VALPAR") = Glo_Emp_prv
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP08"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Teléfono de la Empresa"
            FilPar("VALPAR") = Glo_Emp_tel
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP09"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Fax de la Empresa"
            FilPar("VALPAR") = Glo_Emp_fax
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP10"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Email de la Empresa"
            FilPar("VALPAR") = Glo_Emp_ema
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP11"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Web de la Empresa"
            FilPar("VALPAR") = Glo_Emp_web
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP12"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Registro mercantil 1 de la Empresa"
            FilPar("VALPAR") = Glo_Emp_re1
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
            FilPar = New_row("PAR")
            FilPar("CODPAR") = "EMP13"
            FilPar("USUPAR") = "XTODOS"
            FilPar("NOMPAR") = "Registro mercantil 2 de la Empresa"
            FilPar("VALPAR") = Glo_Emp_re2
            QuitarNulos(FilPar, True, False, "")
            Graba("PAR", FilPar, "", "", False, "", "", "", "", "")
        Else
            ' Parameters appear as columns of Par_Tab, and a missing EMP01 column is taken to mean
            ' the EMP* parameters are not stored yet.
            If Par_Tab.Columns.IndexOf("EMP01") = -1 Then
                ' All fields are cleared first, so a missing file or a short file leaves the
                ' remaining fields as empty strings rather than stale values.
                Glo_Empresa = "" : Glo_Emp_sub = "" : Glo_Emp_cif = "" : Glo_Emp_dir = "" : Glo_Emp_cpo = "" : Glo_Emp_pob = "" : Glo_Emp_prv = "" : Glo_Emp_tel = "" : Glo_Emp_fax = "" : Glo_Emp_ema = "" : Glo_Emp_web = "" : Glo_Emp_re1 = "" : Glo_Emp_re2 = ""
                If Existe_fic(Glo_Path & "FGEMAW.DAT", False) Then
                    ' Uses fixed file number 1. Each line fills the next field in EMP order and is
                    ' trimmed; reading stops filling fields at end of file.
                    FileOpen(1, Glo_Path & "FGEMAW.DAT", OpenMode.Input)
                    If Not EOF(1) Then Glo_Empresa = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_sub = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_cif = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_dir = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_cpo = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_pob = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_prv = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_tel = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_fax = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_ema = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_web = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_re1 = Trim(LineInput(1))
                    If Not EOF(1) Then Glo_Emp_re2 = Trim(LineInput(1))
                    FileClose(1)
                Else
                    ' When neither parameters nor the file exist, the fields stay empty and the
                    ' user is told to fill in the EMP* parameters by hand.
                    MsgBox("*** AVISO IMPORTANTE *** Deberá revisar los parámetros de la empresa (vaya a parámetros y busque los EMP*)")
                End If
            Else
                Glo_Empresa = Par("EMP01")
                Glo_Emp_sub = Par("EMP02")
                Glo_Emp_cif = Par("EMP03")
                Glo_Emp_dir = Par("EMP04")
                Glo_Emp_cpo = Par("EMP05")
                Glo_Emp_pob = Par("EMP06")
                Glo_Emp_prv = Par("EMP07")
                Glo_Emp_tel = Par("EMP08")
                Glo_Emp_fax = Par("EMP09")
                Glo_Emp_ema = Par("EMP10")
                Glo_Emp_web = Par("EMP11")
                Glo_Emp_re1 = Par("EMP12")
                Glo_Emp_re2 = Par("EMP13")
            End If
        End If
        ' Get_Par(True) runs after both the write and the read paths.
        Get_Par(True)
        Depura("Fin acceso " & Modo & " a parámetros EMP* de empresa", False)
    End Sub
    ''' <summary>
    ''' Builds "col = value" tests joined by AND for the row's columns that also appear in the Clv
    ''' table named by the columns' common suffix, then passes the text through Quita_and.
    ''' </summary>
    Function Condicion_Row(Row As DataRow) As String
        '31-3-04 a partir de una fila con todos los campos rellenos genera una condición
        Dim Cadena$ = "", Valor$
        Dim Tab As DataTable = Row.Table
        Dim Tabla$ = "", C1 As Integer = Len(Tab.Columns(0).ColumnName), i As Integer
        ' Scans from the end of the first column name for the first character that differs from
        ' the second name. For CODPAR and NOMPAR, R, A and P match and position 3 differs, so
        ' Tabla becomes "PAR".
        For i = C1 To 1 Step -1
            If Not Mid(UCase(Tab.Columns(0).ColumnName), i, 1) = Mid(UCase(Tab.Columns(1).ColumnName), i, 1) Then
                Tabla = Mid(UCase(Tab.Columns(0).ColumnName), i + 1, C1 - i + 1)
                Exit For
            End If
        Next
        For i = 0 To Tab.Columns.Count - 1
            ' Only columns present in Clv.Tables(Tabla) enter the condition. Tabla must name a
            ' table in Clv, or the indexer returns Nothing and the IndexOf call fails.
            If Not Clv.Tables(Tabla).Columns.IndexOf(Tab.Columns(i).ColumnName) = -1 Then
                Valor = Row(i)
                If Tab.Columns(i).DataType.ToString = "System.String" Then
                    ' An empty or null string value is compared as an empty literal.
                    If Nada(Valor, False) Then Valor = ""
                    ' SQL Server gets single quotes with embedded ones doubled, so O'Neil becomes
                    ' 'O''Neil'. Otherwise double quotes are used and embedded double quotes are
                    ' doubled.
                    If SqlServer Then
                        Cadena = Cadena & " AND " & Tab.Columns(i).ColumnName & " = '" & Replace(Valor, "'", "''") & "'"
                    Else
                        Cadena = Cadena & " AND " & Tab.Columns(i).ColumnName & " = " & Chr(34) & Replace(Valor, Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    End If
                Else
                    If Tab.Columns(i).DataType Is GetType(Date) Then
                        If SqlServer Then
                            ' SQL Server receives 'yyyyMMdd HH:mm:ss' text. The other branch uses
                            ' Access-style #yyyy-MM-dd HH:mm:ss# literals. Both use the invariant
                            ' culture so separators do not depend on the machine locale.
                            Valor = "'" & CDate(Row(i)).ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
                        Else
                            Valor = "#" & CDate(Row(i)).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "#"
                        End If
                    Else
                        ' Invariant formatting keeps a decimal point in numbers, so one and a half
                        ' is written 1.5 even under a comma-decimal culture.
                        Valor = Convert.ToString(Row(i), CultureInfo.InvariantCulture)
                    End If
                    ' An empty non-string value is compared as 0.
                    If Nada(Valor, False) Then Valor = "0"
                    Cadena = Cadena & " AND " & Tab.Columns(i).ColumnName & " = " & Valor
                End If
            End If
        Next
        Condicion_Row = " " & Quita_and(Cadena)
    End Function
    ''' <summary>
    ''' Returns three characters after the first "FROM " found, or, if "WHERE" comes first, the
    ''' trimmed text after it. For "SELECT * FROM PAR WHERE X=1" it returns "PAR"; if neither word
    ''' is found, it returns "". The match is case-sensitive.
    ''' </summary>
    Function Fic_Sel(Query As String) As String
        Dim i As Integer
        For i = 1 To Len(Query) - 1
            If Mid(Query, i, 4) = "FROM" Then
                ' Only three characters are taken, so longer table names are cut short.
                Fic_Sel = Mid(Query, i + 5, 3)
                Exit Function
            End If
            If Mid(Query, i, 5) = "WHERE" Then
                Fic_Sel = Trim(Mid(Query, i + 5, Len(Query) - i - 4))
                Exit Function
            End If
        Next
        Fic_Sel = ""
    End Function
    Sub Carga_Conf_Braletro()
        Dim Ds As DataSet
        Dim Fila As DataRow
        ' Single quotes in the user name are doubled before it is embedded in the SQL literal.
        Ds = Sel("SELECT CARCFGRAM,CONCFGRAM,FICCFGRAM,SELCFGRAM,USUCFGRAM FROM CFGRAM WHERE USUCFGRAM = '" & Replace(Glo_Usu, "'", "''") & "'", "", "", False, False, "", "", False)
        ' Only users who are not administrators and have no rows get copies of the ADMIN
        ' configuration.
        If Ds.Tables(0).Rows.Count = 0 And Not Glo_EsAdmin Then
            Ds = Sel("SELECT CARCFGRAM,CONCFGRAM,FICCFGRAM,SELCFGRAM,USUCFGRAM FROM CFGRAM WHERE USUCFGRAM = 'ADMIN'", "", "", False, False, "", "", False)
            For Each Fila In Ds.Tables(0).Rows
                ' Each ADMIN row is copied under the current user with CONCFGRAM set to a single
                ' space instead of the admin's value.
                Sql("INSERT INTO CFGRAM (USUCFGRAM, FICCFGRAM, SELCFGRAM, CONCFGRAM, CARCFGRAM) VALUES ('" & Replace(Glo_Usu, "'", "''") & "','" & Replace(Fila("FICCFGRAM") & "", "'", "''") & "','" & Replace(Fila("SELCFGRAM") & "", "'", "''") & "',' ','" & Replace(Fila("CARCFGRAM") & "", "'", "''") & "')", "", False, True)
            Next
            ' Reloads with SELECT *, so after seeding, the table holds every CFGRAM column rather
            ' than the five listed above.
            Ds = Sel("SELECT * FROM CFGRAM WHERE USUCFGRAM = '" & Replace(Glo_Usu, "'", "''") & "'", "", "", False, False, "", "", False)
        End If
        Ds.Tables(0).TableName = "CFGRAM"
        ' A copy is added because a DataTable can belong to only one DataSet. Cfg must not already
        ' hold a CFGRAM table, since DataTableCollection.Add rejects duplicate names.
        Cfg.Tables.Add(Ds.Tables(0).Copy())
    End Sub
    ''' <summary>
    ''' GrabaClave is stored under the BRALETRO key only when it is not empty. The Driver check
    ''' decides whether the full data source setup runs or only DBQ is refreshed.
    ''' </summary>
    Sub Graba_Odbc_Creando(GrabaClave As String)
        Depura("Antes de grabar en el registro", False)
        ' Each level of the key path is opened for writing or created if missing. If a level still
        ' cannot be obtained, End terminates the whole process after the message.
        Dim Clave As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ODBC", True)
        If Clave Is Nothing Then Clave = Registry.CurrentUser.CreateSubKey("Software\ODBC")
        If Clave Is Nothing Then
            MsgBox("Error Creando ODBC")
            End
        End If
        Clave.Close()
        Clave = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI", True)
        If Clave Is Nothing Then Clave = Registry.CurrentUser.CreateSubKey("Software\ODBC\ODBC.INI")
        If Clave Is Nothing Then
            MsgBox("Error Creando ODBC\ODBC.INI")
            End
        End If
        Clave.Close()
        Clave = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\BRALETRO", True)
        If Clave Is Nothing Then Clave = Registry.CurrentUser.CreateSubKey("Software\ODBC\ODBC.INI\BRALETRO")
        If Not Clave Is Nothing Then Clave.Close()
        ' Reopening for writing here covers both the existing and the newly created key before the
        ' check below.
        Clave = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\BRALETRO", True)
        If Clave Is Nothing Then
            MsgBox("Error Creando ODBC\ODBC.INI\BRALETRO")
            End
        End If
        ' From here on Clave points at the BRALETRO key, which the ClaveBraletro value below also
        ' uses.
        Clave.SetValue("DBQ", Glo_Path & "BRALETRO.MDB")
        ' A missing Driver value is taken to mean the data source has not been set up yet.
        If Clave.GetValue("Driver") Is Nothing Then
            Err.Clear()
            ' Clones the "Ms Access Database" source: its values and subkey names, then its
            ' Engines\Jet values. BRALETRO is then listed under the Access driver name.
            Clave.Close()
            Clave = Registry.CurrentUser.CreateSubKey("Software\ODBC\ODBC.INI\ODBC Data Sources")
            ' Listing the name under ODBC Data Sources is what makes BRALETRO appear as a user
            ' data source.
            Clave.SetValue("BRALETRO", "Microsoft Access Driver (*.mdb)")
            Clave.Close()
            Clave = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI", True)
            Dim Origen As RegistryKey = Clave.OpenSubKey("Ms Access Database")
            Dim Destino As RegistryKey = Clave.CreateSubKey("BRALETRO")
            ' If the source key is absent, empty arrays give UBound -1, so the copy loops run zero
            ' times.
            Dim Nombres() As String = If(Origen Is Nothing, New String() {}, Origen.GetValueNames())
            Dim n As Int16
            For n = 0 To UBound(Nombres, 1)
                Destino.SetValue(Nombres(n), Origen.GetValue(Nombres(n), ""))
            Next
            Destino.SetValue("FIL", "MS Access;")
            Nombres = If(Origen Is Nothing, New String() {}, Origen.GetSubKeyNames())
            For n = 0 To UBound(Nombres, 1)
                Destino.CreateSubKey(Nombres(n))
            Next
            Destino.OpenSubKey("Driver", True)
            ' Driver and DriverId are written after the copy, so they replace any values taken
            ' from the source.
            Destino.SetValue("Driver", "odbcjt32.dll")
            Destino.OpenSubKey("DriverId", True)
            Destino.SetValue("DriverId", "25")
            Destino.Flush()
            Destino.Close()
            If Not Origen Is Nothing Then Origen.Close()
            Origen = Clave.OpenSubKey("Ms Access Database\Engines\Jet")
            Destino = Clave.CreateSubKey("BRALETRO\Engines\Jet")
            Nombres = If(Origen Is Nothing, New String() {}, Origen.GetValueNames())
            For n = 0 To UBound(Nombres, 1)
                Destino.SetValue(Nombres(n), Origen.GetValue(Nombres(n), ""))
            Next
            Destino.Flush()
            Destino.Close()
            If Not Origen Is Nothing Then Origen.Close()
            Clave.Close()
            ' DBQ is written again because the values copied from the source may have replaced it.
            Clave = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\BRALETRO", True)
            Clave.SetValue("DBQ", Glo_Path & "BRALETRO.MDB")
            If Err.Number = 91 Then
                MsgBox("AVISO IMPORTANTE. No se pudo escribir BRALETRO en el catálogo de ODBC." & vbCr & "Revise los permisos de usuario y compruebe que puede escribir en el registro de Windows" & vbCr & "Si el problema persiste cree manualmente el catálogo BRALETRO con el driver MS Access en la ODBC del equipo")
            End If
        End If
        ' The ClaveBraletro value is written only when Nada reports GrabaClave as not empty.
        If Not Nada(GrabaClave, False) Then
            ' Creates a subkey and a value that share the name ClaveBraletro under BRALETRO.
            Clave.CreateSubKey("ClaveBraletro")
            Clave.SetValue("ClaveBraletro", GrabaClave)
        End If
        Depura("Inicio. Después de grabar en el registro", False)
    End Sub


End Module
