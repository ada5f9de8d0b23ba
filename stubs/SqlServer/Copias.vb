' Part of the SQL Server stand-in (see Servidor.vb): the backups of a database.
'   BACKUP DATABASE name TO DISK = 'file' [WITH ...]      the file is the database as MariaDB's own dump
'                                                         (mariadb-dump: tables, rows, procedures, functions)
'   RESTORE DATABASE name FROM DISK = 'file' [WITH ...]   the database is made anew from such a file (the
'                                                         mariadb client runs it), so a plain SQL script of
'                                                         MariaDB, such as db/empresa.sql, restores as well
'   ALTER DATABASE name MODIFY FILE (...)                 no effect: the data files are MariaDB's
' Name and file may be variables (@P1). The MOVE options name data files of SQL Server, which MariaDB keeps
' in its own folder: they have no effect. A Windows path is taken on this machine with its backslashes as
' slashes, and one without a leading slash ("C:\SOFYSDAT\...") from the root, as the start lays out C:.

Imports System.Diagnostics
Imports System.IO

Partial Friend Class Ejecutor

    Private Sub Copia(l As List(Of Tok))
        If l(0).Es("ALTER") Then
            If l.Count > 4 AndAlso l(3).Es("MODIFY") AndAlso l(4).Es("FILE") Then R.FinSentencia(0, 0, False) : Return
            Throw NoAdmitido("ALTER DATABASE")
        End If
        Dim Disco = l.FindIndex(Function(t) t.Es("DISK"))
        If l.Count < 6 OrElse Not l(1).Es("DATABASE") OrElse Disco <> 4 OrElse Not l(5).EsSimbolo("=") Then Throw NoAdmitido(l(0).Texto & " sin DATABASE ... DISK =")
        Dim Fin = l.FindIndex(Function(t) t.Es("WITH"))
        Dim Nombre = CStr(If(l(2).Tipo = TipoTok.Variable, Valor(l.GetRange(2, 1)), l(2).Texto))
        Dim Fichero = CStr(Valor(l.GetRange(6, If(Fin < 0, l.Count, Fin) - 6))).Replace("\", "/")
        If Not Fichero.StartsWith("/") Then Fichero = "/" & Fichero
        Dim Orden = l(0).Texto.ToUpperInvariant()
        If Orden = "BACKUP" Then
            Cliente("mariadb-dump", Fichero, Nothing, "--routines", "--no-tablespaces", "--single-transaction", Nombre)
        Else
            If Not File.Exists(Fichero) Then Throw New ErrorSql(3201, "No se puede abrir el dispositivo de copia de seguridad '" & Fichero & "'. Error del sistema operativo 2(El sistema no puede encontrar el archivo especificado.).")
            Ejecuta("DROP DATABASE IF EXISTS `" & Nombre & "`", 0, False)
            Ejecuta("CREATE DATABASE `" & Nombre & "`", 0, False)
            ' The file is UTF-8 whatever the locale (utf8mb3, as scripts/services.sh loads db/*.sql).
            Cliente("mariadb", Nothing, Fichero, "--default-character-set=utf8mb3", Nombre)
            If Base.Equals(Nombre, StringComparison.OrdinalIgnoreCase) Then Db.ChangeDatabase(Nombre)
        End If
        R.ErrorTds(0, 0, Orden & " DATABASE procesó correctamente la base de datos " & Nombre & ".")
        R.FinSentencia(0, 0, False)
    End Sub

    ' The MariaDB client program, logged in as this session, writing to Salida or reading Entrada.
    Private Sub Cliente(programa As String, salida As String, entrada As String, ParamArray args As String())
        Dim Inicio As New ProcessStartInfo(programa) With {.RedirectStandardError = True, .RedirectStandardOutput = salida IsNot Nothing,
            .RedirectStandardInput = entrada IsNot Nothing, .UseShellExecute = False}
        For Each a In {"--host=" & Servidor.MariaDbServidor, "--port=" & Servidor.MariaDbPuerto, "--user=" & Usuario}.Concat(args)
            Inicio.ArgumentList.Add(a)
        Next
        Inicio.Environment("MYSQL_PWD") = Clave
        Using P = Process.Start(Inicio)
            Dim Errores = P.StandardError.ReadToEndAsync()
            If salida IsNot Nothing Then
                Using F = File.Create(salida)
                    P.StandardOutput.BaseStream.CopyTo(F)
                End Using
            End If
            If entrada IsNot Nothing Then
                Using F = File.OpenRead(entrada)
                    F.CopyTo(P.StandardInput.BaseStream)
                End Using
                P.StandardInput.Close()
            End If
            P.WaitForExit()
            If P.ExitCode <> 0 Then Throw New ErrorSql(3013, "La copia termina de forma anómala (" & programa & "): " & Errores.Result.Trim())
        End Using
    End Sub

End Class
