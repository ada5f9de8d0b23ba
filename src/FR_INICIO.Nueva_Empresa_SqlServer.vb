' Creates a new company as a SQL Server database from a pipe-separated connection line whose
' fields 1 to 5 hold the type, server, catalog, user and password, split with
' Comun_Publico.Get_Campos and rebuilt after each change. It asks for the company folder and
' checks the name, the connection and the template files. It also refuses to go on if the folder,
' the .mdf or .ldf files or the database already exist. It then writes WCREA.SQL from CREATE7.SQL
' plus a restore of a blank backup, runs it through osql and checks the server for the new
' database. The script is written before the folder is made, and the folder is removed again if
' osql cannot be started or the database does not appear. On success it writes SOFYSSQL.TXT into
' the folder, may add a CONFIG.TXT entry, and leaves Glo_Unidad, SqlServer, SqlExpress and the
' Glo_Emp_* globals set.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Nueva_Empresa_SqlServer(DatosConexion As String)
        Dim Linea_Script$
        Dim fich$
        Dim DatosCtl$(0)
        Dim Unidad_App As String
        Dim ConexionEnEmpresa As String
        Dim VacíaBak As String
        Dim VacíaNombre As String

        DatosCtl = Comun_Publico.Get_Campos(DatosConexion)
        ' Indexes 1 to 5 are read below, so a split with an upper bound below 5 is refused before
        ' any of them is touched.
        If UBound(DatosCtl) < 5 Then
            MsgBox("Datos de Conexión incorrectos")
            Exit Sub
        End If
        ' When a catalog is given, a password containing "##" is passed with that catalog through
        ' Version7.Des_Catalogo_Usuario_Password, and then the catalog is blanked. The line is
        ' rebuilt with an empty third field, so later queries on DatosConexion run at server
        ' level.
        If DatosCtl(3) <> "" Then
            If InStr(DatosCtl(5), "##") > 0 Then
                DatosCtl(5) = Version7.Des_Catalogo_Usuario_Password(DatosCtl(3), DatosCtl(5))
            End If
            DatosCtl(3) = ""
            DatosConexion = DatosCtl(1) & "|" & DatosCtl(2) & "||" & DatosCtl(4) & "|" & DatosCtl(5)
        End If
        Unidad_App = AppDrive
        fich = InputBox("Nueva empresa en el servidor " & DatosCtl(2), "CREAR EMPRESA", Unidad_App & "\SOFYSDAT\DEMO")
        ' An entry without SOFYSDAT that Nombre_Fichero returns unchanged is placed under the
        ' application drive, so typing ACME becomes <drive>\SOFYSDAT\ACME.
        If InStr(fich, "SOFYSDAT") = 0 And fich = Nombre_Fichero(fich) Then fich = Unidad_App & "\SOFYSDAT\" & fich
        If Nada(fich, False) Then Exit Sub
        If Not (Version7.Arj_Compatible(fich)) Then Exit Sub
        Dim NombreEntrada$
        NombreEntrada = Nombre_Fichero(fich)
        If Nada(NombreEntrada, False) Then Exit Sub

        Dim MskAnt$
        ' Built once and appended to each "already exists" refusal for the folder, the .mdf and
        ' the .ldf, so it names the paths derived from this entry.
        MskAnt = "Si está intentando crear una empresa que ya existía con anterioridad siga estos pasos:" & vbCrLf & vbCrLf &
                 "1.- Renombre la carpeta " & vbCrLf &
                 "    " & fich & vbCrLf &
                 "             con el nombre " & vbCrLf &
                 "    " & Replace(fich, NombreEntrada, NombreEntrada & "_ANT") & vbCrLf & vbCrLf &
                 "2.- Renombre el archivo " & vbCrLf &
                 "    " & Unidad_App & "\SQLDATOS\" & NombreEntrada & "_LOG.ldf" & vbCrLf &
                 "             con el nombre " & vbCrLf &
                 "    " & Unidad_App & "\SQLDATOS\" & NombreEntrada & "_LOG.ldf_ANT" & vbCrLf & vbCrLf &
                 "3.- Renombre el archivo " & vbCrLf &
                 "    " & Unidad_App & "\SQLDATOS\" & NombreEntrada & "_DATA.mdf" & vbCrLf &
                 "             con el nombre " & vbCrLf &
                 "    " & Unidad_App & "\SQLDATOS\" & NombreEntrada & "_DATA.mdf_ANT" & vbCrLf & vbCrLf &
                 "3.- Cree la empresa como si fuera una empresa nueva (con el mismo nombre que tenía antes)" & vbCrLf & vbCrLf &
                 "4.- Copie todos los archivos que hay en la carpeta " & vbCrLf &
                 "     " & fich & "_ANT" & vbCrLf &
                 "             a la carpeta " & vbCrLf &
                 "     " & fich & vbCrLf &
                 "   *** SIN REEMPLAZAR EL ARCHIVO SOFYSSQL.TXT cuando se le pregunte ***" & vbCrLf & vbCrLf &
                 "6.- Entre en la empresa creada y use la opción de restaurar copia de seguridad (de la última copia generada, archivo .bak)"

ExistirAlgo:
        ' In development mode the existing folder can be renamed with a 0 before its name, for
        ' example C:\SOFYSDAT\DEMO to C:\SOFYSDAT\0DEMO, and the jump back repeats the check on
        ' the now free path.
        If Existe_dir(fich, False) Then
            If Glo_Desarrollo Then
                If MsgBoxResult.Yes = MsgBox("¿Deseas renombrar " & vbCrLf & fich & " a " & vbCrLf & Replace(fich, "\SOFYSDAT\", "\SOFYSDAT\0") & vbCrLf & " y crear la nueva?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
                    Rename(fich, Replace(fich, "\SOFYSDAT\", "\SOFYSDAT\0"))
                    GoTo ExistirAlgo
                End If
            End If
            MsgBox("AVISO: EMPRESA YA EXISTENTE. CARPETA " & fich & vbCrLf & vbCrLf & MskAnt)
            Exit Sub
        End If
        ' Names of three characters or fewer are refused, so ABCD is the shortest name that
        ' passes.
        If Len(Comun_Publico.Nombre_Fichero(fich)) <= 3 Then
            MsgBox("La empresa tiene que tener al menos 3 carácteres")
            Exit Sub
        End If
        If IsNumeric(Mid(Nombre_Fichero(fich), 1, 1)) Then
            MsgBox("El nombre debe empezar por una letra.")
            Exit Sub
        End If
        If Not (Existe_fic(AppDrive & "\WSOFYS-7\CREATE7.SQL", False)) Then
            MsgBox("Necesita el fichero " & AppDrive & "\WSOFYS-7\CREATE7.SQL para poder crear la empresa")
            Exit Sub
        End If
        ' The server check picks the blank backup, and VacíaNombre is the prefix of its logical
        ' file names, which the RESTORE ... MOVE and MODIFY FILE lines written below depend on.
        If Version7.Sql2017(Datos.Genera_Cnn(DatosConexion, "")) Then
            VacíaBak = "VACIA12.bak"
            VacíaNombre = "VACIA12"
        Else
            VacíaBak = "VACIASQL.bak"
            VacíaNombre = "VACIASQL"
        End If
        If Not (Existe_fic(AppDrive & "\WSOFYS-7\" & VacíaBak, False)) Then
            MsgBox("Necesita el fichero " & AppDrive & "\WSOFYS-7\" & VacíaBak & " para poder crear la empresa")
            Exit Sub
        End If

        ' Only a path with a drive letter yields a unit, for example d:\SOFYSDAT\ACME gives D:.
        ' Any other form leaves it empty and is refused, because the database files go to
        ' <unit>\SQLDATOS.
        If Mid(fich, 2, 2) = ":\" Then
            Glo_Unidad = UCase(Mid(fich, 1, 2))
        Else
            Glo_Unidad = ""
        End If
        If Glo_Unidad = "" Then
            MsgBox("No se pudo establecer la ubicación de la carpeta SQLDATOS" & vbCrLf & "La empresa a crear debe tener un formato similar a: " & vbCrLf & vbCrLf & Unidad_App & "\SOFYSDAT\XXXXXXXX" & vbCrLf & vbCrLf & "donde XXXXXXXX es el código de la empresa")
            Exit Sub
        End If
        ' MkDir is tried once, and the second existence check catches a folder that still could
        ' not be made.
        If Not (Existe_dir(Glo_Unidad & "\SQLDATOS", False)) Then MkDir(Glo_Unidad & "\SQLDATOS")
        If Not (Existe_dir(Glo_Unidad & "\SQLDATOS", False)) Then
            MsgBox("No se pudo crear la carpeta " & Glo_Unidad & "\SQLDATOS")
            Exit Sub
        End If

        ' InStr searches for the name inside the text SQLEXPRESS, so names such as EXPRESS or
        ' SQLEX are refused.
        If InStr("SQLEXPRESS", UCase(NombreEntrada)) > 0 Then
            MsgBox("Nombre " & NombreEntrada & " incorrecto")
            Exit Sub
        End If

        Dim NuevosDatosConexion As String
        NuevosDatosConexion = DatosConexion
        ' "local" is replaced before parentheses are stripped, so "(local)" becomes the bare
        ' machine name. The company name is put into the catalog field.
        NuevosDatosConexion = Replace(NuevosDatosConexion, "local", System.Environment.MachineName)
        NuevosDatosConexion = Replace(NuevosDatosConexion, "||sa", "|" & NombreEntrada & "|sa")
        NuevosDatosConexion = Replace(NuevosDatosConexion, "||SA", "|" & NombreEntrada & "|sa")
        NuevosDatosConexion = Replace(NuevosDatosConexion, "(", "")
        NuevosDatosConexion = Replace(NuevosDatosConexion, ")", "")
        DatosCtl = Comun_Publico.Get_Campos(NuevosDatosConexion)
        DatosCtl(3) = NombreEntrada
        ' For example SQLSERVER|(local)||sa|pw for company ACME on machine PC1 ends as
        ' SQLSERVER|PC1|ACME|sa|pw.
        NuevosDatosConexion = DatosCtl(1) & "|" & DatosCtl(2) & "|" & DatosCtl(3) & "|" & DatosCtl(4) & "|" & DatosCtl(5)
        ' A password still containing "##" is passed through Des_Catalogo_Usuario_Password with
        ' the new company name as catalog before the line is rebuilt.
        If InStr(NuevosDatosConexion, "##", vbBinaryCompare) > 0 Then
            DatosCtl = Comun_Publico.Get_Campos(NuevosDatosConexion)
            DatosCtl(5) = Version7.Des_Catalogo_Usuario_Password(DatosCtl(3), DatosCtl(5))
            NuevosDatosConexion = DatosCtl(1) & "|" & DatosCtl(2) & "|" & DatosCtl(3) & "|" & DatosCtl(4) & "|" & DatosCtl(5)
        End If
        ' Leftover data or log files under SQLDATOS would be in the way of the MOVE targets of the
        ' restore, so either one stops creation.
        If Existe_fic(Glo_Unidad & "\SQLDATOS\" & NombreEntrada & "_DATA.mdf", False) Then
            MsgBox("AVISO: El archivo " & Glo_Unidad & "\SQLDATOS\" & NombreEntrada & "_DATA.mdf ya existe" & vbCrLf & vbCrLf & MskAnt)
            Exit Sub
        End If
        If Existe_fic(Glo_Unidad & "\SQLDATOS\" & NombreEntrada & "_LOG.ldf", False) Then
            MsgBox("AVISO: El archivo " & Glo_Unidad & "\SQLDATOS\" & NombreEntrada & "_LOG.ldf ya existe" & vbCrLf & vbCrLf & MskAnt)
            Exit Sub
        End If

        SqlServer = True
        ' SqlExpress is only ever set to True here, never reset.
        If InStr(UCase(NuevosDatosConexion), "SQLEXPRESS") > 0 Then SqlExpress = True
        ConexionEnEmpresa = NuevosDatosConexion
        ' The catalog field is emptied so the checks below run at server level.
        DatosCtl = Comun_Publico.Get_Campos(ConexionEnEmpresa)
        ConexionEnEmpresa = DatosCtl(1) & "|" & DatosCtl(2) & "||" & DatosCtl(4) & "|" & DatosCtl(5)


        '17/03/20 COMPROBAR CONEXIÓN
        Dim MySelect$
        Dim Ds_Bases As DataSet
        MySelect = "SELECT * FROM MASTER..SYSDATABASES"
        Ds_Bases = Datos.Sel(MySelect, "", Datos.Genera_Cnn(ConexionEnEmpresa, ""), False, False, "", "", False)
        ' An empty table collection from Datos.Sel is taken as a failed connection. The message
        ' suggests the same line with \SQLEXPRESS after the machine name, in lower case with port
        ' 1433, unchanged and in upper case.
        If Ds_Bases.Tables.Count = 0 Then
            MsgBox("Conexión incorrecta. Pruebe a cambiar mayúsculas y minúsculas en el nombre del servidor y password. Pruebe también las siguientes conexiones : " & vbCr &
             LCase(Replace(ConexionEnEmpresa, System.Environment.MachineName, System.Environment.MachineName & "\SQLEXPRESS,1433")) & vbCr &
             Replace(ConexionEnEmpresa, System.Environment.MachineName, System.Environment.MachineName & "\SQLEXPRESS") & vbCr &
             UCase(Replace(ConexionEnEmpresa, System.Environment.MachineName, System.Environment.MachineName & "\SQLEXPRESS")))
            Exit Sub
        End If

        ' Apostrophes in the name are doubled for the literal. When a row comes back, its filename
        ' column shows where the existing database lives.
        MySelect = "SELECT * FROM MASTER..SYSDATABASES WHERE NAME = '" & Replace(NombreEntrada, "'", "''") & "'"
        Ds_Bases = Datos.Sel(MySelect, "", Datos.Genera_Cnn(ConexionEnEmpresa, ""), False, False, "", "", False)
        If Ds_Bases.Tables(0).Rows.Count > 0 Then
            MsgBox("Base de datos " & NombreEntrada & " ya existente en " & Ds_Bases.Tables(0).Rows(0).Item("filename"))
            Exit Sub
        End If

        '27/08/2019
        If InStr(UCase(ConexionEnEmpresa), "SQLSERVER") <> 0 Then
            '27/08/21 RESPALDO DEL CAMBIO DE IDIOMA
            Datos.Sql("if (select count(*) from master..syslanguages where name = 'Spanish') > 0 exec sp_defaultlanguage sa, 'Spanish'", Datos.Genera_Cnn(ConexionEnEmpresa, ""), False, True)
            ' The default language of sa is attempted under each of three spellings. Each call
            ' runs only if that name is listed in syslanguages, so a server lacking all three is
            ' left unchanged.
            Datos.Sql("if (select count(*) from master..syslanguages where name = 'español') > 0 exec sp_defaultlanguage sa, 'español'", Datos.Genera_Cnn(ConexionEnEmpresa, ""), False, True)
            Datos.Sql("if (select count(*) from master..syslanguages where name = 'Español') > 0 exec sp_defaultlanguage sa, 'Español'", Datos.Genera_Cnn(ConexionEnEmpresa, ""), False, True)
        End If

        FileOpen(1, WsofysPath & "\CREATE7.SQL", OpenMode.Input)
        FileOpen(2, WsofysPath & "\WCREA.SQL", OpenMode.Output)
        Do While Not EOF(1)
            Linea_Script = LineInput(1)
            ' A template holding CREATE TABLE or INSERT INTO lines is refused as out of date. Both
            ' file numbers are closed before leaving so they are free for later FileOpen calls.
            If InStr(Linea_Script, "CREATE TABLE") > 0 Or InStr(Linea_Script, "INSERT INTO") > 0 Then
                FileClose(1)
                FileClose(2)
                MsgBox("AVISO: Fichero CREATE7.sql no está actualizado. Descárguelo de www.software-gestion.example")
                Exit Sub
            End If
            ' Placeholders are filled per line, for example ##PATH## becomes D:\SQLDATOS\ and
            ' ##EMPRESA## becomes ACME.
            Linea_Script = Replace(Linea_Script, "##PATH##", Glo_Unidad & "\SQLDATOS\")
            Linea_Script = Replace(Linea_Script, "##EMPRESA##", NombreEntrada)
            PrintLine(2, Linea_Script)
        Loop
        PrintLine(2, "GO")
        ' The blank backup is restored under the company name, and MOVE sends its logical data and
        ' log files to <unit>\SQLDATOS\<name>_DATA.mdf and _LOG.ldf, the same paths checked
        ' earlier.
        PrintLine(2, "RESTORE DATABASE " & NombreEntrada & " FROM DISK='" & AppDrive & "\WSOFYS-7\" & VacíaBak & "' WITH REPLACE, MOVE '" & VacíaNombre & "_DATA' TO N'" & Glo_Unidad & "\SQLDATOS\" & NombreEntrada & "_DATA.mdf', MOVE '" & VacíaNombre & "_LOG' TO N'" & Glo_Unidad & "\SQLDATOS\" & NombreEntrada & "_LOG.ldf'")
        PrintLine(2, "GO")
        ' The logical file names taken over from the backup are renamed to the company name.
        PrintLine(2, "ALTER DATABASE " & NombreEntrada & " MODIFY FILE (NAME = '" & VacíaNombre & "_Data', NEWNAME = '" & NombreEntrada & "_Data')")
        PrintLine(2, "ALTER DATABASE " & NombreEntrada & " MODIFY FILE (NAME = '" & VacíaNombre & "_Log', NEWNAME = '" & NombreEntrada & "_Log')")
        PrintLine(2, "GO")
        ' A marker row is inserted in PAR and then selected, so the report file shows the success
        ' text when the script ran through.
        PrintLine(2, "INSERT INTO " & NombreEntrada & "..PAR (USUPAR,CODPAR,NOMPAR,VALPAR) VALUES ('XTODOS','NUEVAEMP','*** EMPRESA CREADA CORRECTAMENTE ***','NUEVAEMP')")
        PrintLine(2, "GO")
        PrintLine(2, "SET NOCOUNT ON SELECT NOMPAR FROM " & NombreEntrada & "..PAR WHERE CODPAR = 'NUEVAEMP'")
        FileClose(1)
        FileClose(2)

        ' The folder is created only once the script has been written completely, and the failure
        ' paths below remove it again with RmDir.
        MkDir(fich)
        If Not (Existe_dir(fich, False)) Then
            MsgBox("AVISO: NO SE PUDO CREAR LA CARPETA " & fich)
            Exit Sub
        End If

        ' The company globals get placeholder texts for the new company.
        Glo_Empresa = "NOMBRE DE SU EMPRESA, S.L."
        Glo_Emp_sub = "SUBNOMBRE DE SU EMPRESA"
        Glo_Emp_cif = "C.I.F."
        Glo_Emp_dir = "DIRECCION"
        Glo_Emp_cpo = "CODIGO POSTAL"
        Glo_Emp_pob = "POBLACION"
        Glo_Emp_prv = "PROVINCIA"
        Glo_Emp_tel = "TELEFONO"
        Glo_Emp_fax = "FAX"
        Glo_Emp_ema = "E-MAIL"
        Glo_Emp_web = "PAGINA WEB"
        Glo_Emp_re1 = ""
        Glo_Emp_re2 = ""
        DatosCtl = Comun_Publico.Get_Campos(NuevosDatosConexion)

        ' Shell is called with Wait set to True, so osql finishes before the server is queried.
        ' With empty user and password it uses -E, otherwise -U and -P, and it writes its output
        ' to INFORME.TXT.
        On Error Resume Next
        Err.Clear()
        If DatosCtl(4) = "" And DatosCtl(5) = "" Then
            Shell("osql -S" & Servidor_Ok(DatosCtl(2)) & " -E -i " & WsofysPath & "\WCREA.SQL -o " & WsofysPath & "\INFORME.TXT", vbMaximizedFocus, True)
        Else
            Shell("osql -S" & Servidor_Ok(DatosCtl(2)) & " -U" & DatosCtl(4) & " -P" & DatosCtl(5) & " -i " & WsofysPath & "\WCREA.SQL -o " & WsofysPath & "\INFORME.TXT", vbMaximizedFocus, True)
        End If
        ' Error 53 is the runtime's file-not-found error, raised when osql cannot be started. The
        ' new folder is removed and End stops the whole application.
        If Err.Number = 53 Then
            MsgBox("ERROR EN LA LLAMADA A SQLSERVER" & vbCrLf & vbCrLf & "Falta el archivo OSQL o no está instalado SQLSERVER" & vbCrLf & vbCrLf & Err.Description)
            RmDir(fich)
            End
        End If
        On Error GoTo 0
        '17/03/20 COMPROBAR QUE LA EMPRESA HA QUEDADO CREADA CORRECTAMENTE
        MySelect = "SELECT * FROM MASTER..SYSDATABASES WHERE NAME = '" & Replace(NombreEntrada, "'", "''") & "'"
        ' If the database does not appear on the server, the empty folder is removed and the
        ' application ends.
        Ds_Bases = Datos.Sel(MySelect, "", Datos.Genera_Cnn(DatosConexion, ""), False, False, "", "", False)
        ' The check uses the original DatosConexion, whose catalog was emptied at the start, so it
        ' reads the server's database list.
        If Ds_Bases.Tables(0).Rows.Count = 0 Then
            Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", vbMaximizedFocus)
            MsgBox("ERROR en la creación de la empresa " & NombreEntrada)
            RmDir(fich)
            End
        End If
        ' The password is passed with the company catalog through
        ' Version7.Mod_Catalogo_Usuario_Password. The first field is written as SQLSERVER whatever
        ' it held before, giving a single line in SOFYSSQL.TXT.
        DatosCtl(5) = Version7.Mod_Catalogo_Usuario_Password(DatosCtl(3), DatosCtl(5))
        NuevosDatosConexion = "SQLSERVER|" & DatosCtl(2) & "|" & DatosCtl(3) & "|" & DatosCtl(4) & "|" & DatosCtl(5)
        FileOpen(1, fich & "\SOFYSSQL.TXT", OpenMode.Output)
        PrintLine(1, NuevosDatosConexion)
        FileClose(1)

        ' When Config gives nothing for the upper-cased folder, a blank line and then name|folder,
        ' for example ACME|D:\SOFYSDAT\ACME, are appended to CONFIG.TXT.
        If Nada(Config(UCase(fich)), False) Then
            FileOpen(1, WsofysPath & "\CONFIG.TXT", OpenMode.Append)
            PrintLine(1, "")
            PrintLine(1, Nombre_Fichero(fich) & "|" & fich)
            FileClose(1)
        End If
        Glo_No_Hagas_El_1 = True
        ' Notepad is opened on the osql report without waiting, and the message asks the user to
        ' restart the application.
        Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", vbMaximizedFocus)

        MsgBox("Empresa creada. Cierre esta ventana y vuelva a entrar a la aplicación." & vbCr & vbCr & "Pulse F1 en la pantalla principal para ver los pasos de configuración")
        Exit Sub


    End Sub

End Class
