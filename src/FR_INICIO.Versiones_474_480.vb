' Upgrades the open database one version step per method, applying schema or data changes through
' Datos. Each method follows the same sequence: it derives the next version from MiVersion, marks
' the VERSION row with an X prefix, reports progress on Abriendo, applies its changes, then stores
' the new version in MiVersion and in VERSION. The methods share only MiVersion and the VERSION
' table, and each derives its target from MiVersion rather than from its own name. Calling them
' out of order would therefore stamp a version that does not match the changes just applied.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "FUNCIONES PUBLICAS DE ACTUALIZACIÓN DE VERSIÓN"

    Public Sub Version_479_480()
        Dim NuevaVersion As String
        Dim Sql As String
        Dim Dr As DataRow
        Dim Ds As DataSet

        ' The last three characters of the version are treated as a counter: if MiVersion were
        ' "04479", Mid gives "479", Val gives 479, and num becomes 480, so NuevaVersion is "04" &
        ' "480" = "04480". Non-numeric text makes Val return 0, giving "001". A counter of 999
        ' becomes "1000", which lengthens the string by one character.
        Dim num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(num, "000")
        ' The current version is written with an X prefix before any change is made, so an upgrade
        ' that stops midway leaves VERSION holding the marked value instead of a clean version
        ' number.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the Abriendo text and cursor before the following
        ' statements keep the UI thread busy.
        Application.DoEvents()

        ' Error suppression is switched on only when Iniciando7 is set and lasts to the end of the
        ' method. Under it, a failing statement is skipped and the final version stamp still runs;
        ' otherwise the first error leaves the method with the X-marked version in place.
        If Iniciando7 Then On Error Resume Next

        'Actualizamos las cuentas cofinancieras
        Sql = "SELECT * FROM CFGPRE WHERE VALCFGPRE LIKE '%COF.%'"
        ' Only rows whose value contains "COF." are loaded, so each Replace below runs just on
        ' candidate rows. A null VALCFGPRE never matches LIKE, so Replace never receives a null
        ' here.
        Ds = Datos.Sel(Sql)
        For Each Dr In Ds.Tables(0).Rows
            ' Replace matches anywhere in the value, so a longer code that begins with one of
            ' these, such as COF.0981, becomes COF.5711. No replacement text contains "COF.0", so
            ' no output of one line can be picked up by a later line, and the order of the lines
            ' does not change the result.
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.098", "COF.571")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.020", "COF.570")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.072", "COF.561")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.014", "COF.591")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.074", "COF.521")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.073", "COF.512")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.094", "COF.564")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.026", "COF.524")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.001", "COF.520")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.055", "COF.560")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.072", "COF.561")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.093", "COF.541")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.017", "COF.535")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.081", "COF.533")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.065", "COF.572")
            Dr.Item("VALCFGPRE") = Replace(Dr.Item("VALCFGPRE"), "COF.044", "COF.541")
            ' Each row is saved as soon as its replacements are done, so a failure partway leaves
            ' earlier rows already rewritten.
            Datos.Graba("CFGPRE", Dr, "S")
        Next

        'marcamos con la nueva versión
        MiVersion = NuevaVersion
        ' The unmarked new version is written only after all changes, which replaces the X-marked
        ' value set at the start.
        Sql = "UPDATE VERSION SET VER = '" & NuevaVersion & "'"
        Datos.Sql(Sql, , , True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_478_479()
        Dim NuevaVersion As String
        Dim Sql As String

        Dim num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(num, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Ponemos fecha a las horas existentes
        Sql = "UPDATE DHO SET FECDHO = '01/01/2007' WHERE FECDHO IS NULL"
        Datos.Sql(Sql, , , True)
        ' The DDL goes through Arregla_Sql, as all table changes in these methods do, while plain
        ' UPDATE statements are sent as written.
        Sql = Arregla_Sql("ALTER TABLE DHO ALTER COLUMN FECDHO DATE NOT NULL")
        Datos.Sql(Sql)

        'marcamos con la nueva versión
        MiVersion = NuevaVersion
        ' Same closing step as the other methods: MiVersion and VERSION both move to the new
        ' value.
        Sql = "UPDATE VERSION SET VER = '" & NuevaVersion & "'"
        Datos.Sql(Sql, , , True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_477_478()
        Dim NuevaVersion As String
        Dim Sql As String

        Dim num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(num, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Añadimos las claves 1 del plan premio a DPC
        Sql = Arregla_Sql("ALTER TABLE DPC ADD DF1DDPC CHAR(3)")
        Datos.Sql(Sql, , , True)
        Sql = Arregla_Sql("ALTER TABLE DPC ADD DF1TDPC CHAR(1)")
        Datos.Sql(Sql)
        Sql = Arregla_Sql("ALTER TABLE DPC ADD DF1CDPC INT")
        Datos.Sql(Sql, , , True)
        Sql = Arregla_Sql("ALTER TABLE DPC ADD DF1LDPC INT")
        Datos.Sql(Sql)

        'marcamos con la nueva versión
        MiVersion = NuevaVersion
        Sql = "UPDATE VERSION SET VER = '" & NuevaVersion & "'"
        Datos.Sql(Sql, , , True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_476_477()
        Dim NuevaVersion As String
        Dim Sql As String

        'Mostramos la nueva versión
        Dim num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(num, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Mejora para la recogida de mantenimientos de las máquinas
        Sql = Arregla_Sql("ALTER TABLE DHO ADD MAQDHO INTEGER")
        Datos.Sql(Sql, , , True)
        Sql = Arregla_Sql("ALTER TABLE MAQ ADD INMMAQ VARCHAR(10)")
        Datos.Sql(Sql)
        Sql = Arregla_Sql("ALTER TABLE MAQ ADD COSBMAQ DECIMAL")
        Datos.Sql(Sql, , , True)
        Sql = Arregla_Sql("ALTER TABLE MAQ ADD COSAMAQ DECIMAL")
        Datos.Sql(Sql)
        Sql = Arregla_Sql("ALTER TABLE MAQ ADD COSGMAQ DECIMAL")
        Datos.Sql(Sql, , , True)
        Sql = Arregla_Sql("ALTER TABLE MAQ ADD OBSMAQ MEMO")
        Datos.Sql(Sql)

        'Mejora en gastos
        Sql = Arregla_Sql("CREATE TABLE GAS ( CUEGAS VARCHAR(10) NOT NULL , " & _
                                                    " SIGGAS CHAR(1) )  ")
        Datos.Sql(Sql, , , True)
        ' On SQL Server the key is a clustered primary key constraint; on the other engine a
        ' unique index with the same name gives the same one-row-per-CUEGAS rule.
        If SqlServer Then
            Sql = "ALTER TABLE [GAS] WITH NOCHECK ADD " & _
                                     "CONSTRAINT [I_GAS] PRIMARY KEY CLUSTERED ([CUEGAS]) ON [PRIMARY]"
            Datos.Sql(Sql)
        Else
            Sql = "CREATE UNIQUE INDEX [I_GAS] ON [GAS]([CUEGAS])"
            Datos.Sql(Sql, , , True)
        End If

        'marcamos con la nueva versión
        MiVersion = NuevaVersion
        Sql = "UPDATE VERSION SET VER = '" & NuevaVersion & "'"
        Datos.Sql(Sql, , , True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_475_476()
        Dim NuevaVersion As String
        Dim Sql As String

        'Mostramos la nueva versión
        Dim num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(num, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Mejora en puntos verdes
        Sql = Arregla_Sql("ALTER TABLE PTOS ADD OBSPTOS VARCHAR(200)")
        Datos.Sql(Sql, , , True)

        'marcamos con la nueva versión
        MiVersion = NuevaVersion
        Sql = "UPDATE VERSION SET VER = '" & NuevaVersion & "'"
        ' The version is stamped even when the ALTER failed under error suppression.
        Datos.Sql(Sql, , , True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_474_475()
        Dim NuevaVersion As String
        Dim Sql As String
        Dim Dr As DataRow

        ' In development mode, a Glo_Dns that contains a dot makes the method leave before the
        ' VERSION row or MiVersion is touched. The database then stays on the current version, and
        ' the step remains pending.
        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And InStr(Glo_Dns, ".") > 0 Then
            MsgBox("GLO_DESARROLLO AVISO: No se activa la versión 475 (la del nombre de empresa en parámetros) por estar accediendo a un ordenador por red o internet")
            Exit Sub
        End If


        'Mostramos la nueva versión
        Dim num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(num, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Metemos el nombre de la empresa en la tabla de parámetros
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP01"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Nombre de la Empresa"
        Dr("VALPAR") = Glo_Empresa
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr, , , False)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP02"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Subnombre de la Empresa"
        Dr("VALPAR") = Glo_Emp_sub
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP03"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Cif de la empresa"
        Dr("VALPAR") = Glo_Emp_cif
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr, , , False)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP04"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Dirección de la empresa"
        Dr("VALPAR") = Glo_Emp_dir
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP05"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Código postal de la empresa"
        Dr("VALPAR") = Glo_Emp_cpo
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr, , , False)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP06"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Población de la Empresa"
        Dr("VALPAR") = Glo_Emp_pob
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP07"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Provincia de la Empresa"
        Dr("VALPAR") = Glo_Emp_prv
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr, , , False)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP08"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Teléfono de la Empresa"
        Dr("VALPAR") = Glo_Emp_tel
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP09"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Fax de la Empresa"
        Dr("VALPAR") = Glo_Emp_fax
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr, , , False)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP10"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Email de la Empresa"
        Dr("VALPAR") = Glo_Emp_ema
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP11"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Web de la Empresa"
        Dr("VALPAR") = Glo_Emp_web
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr, , , False)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP12"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Registro mercantil 1 de la Empresa"
        Dr("VALPAR") = Glo_Emp_re1
        QuitarNulos(Dr)
        Datos.Graba("PAR", Dr)
        Dr = Datos.New_row("PAR")
        Dr("CODPAR") = "EMP13"
        Dr("USUPAR") = "XTODOS"
        Dr("NOMPAR") = "Registro mercantil 2 de la Empresa"
        Dr("VALPAR") = Glo_Emp_re2
        QuitarNulos(Dr)
        ' EMP13 is the last parameter row; the version is stamped only after all thirteen save
        ' calls.
        Datos.Graba("PAR", Dr, , , False)

        'marcamos con la nueva versión
        MiVersion = NuevaVersion
        ' Same final stamp as the other steps: after this, VERSION holds the new value without the
        ' X prefix.
        Sql = "UPDATE VERSION SET VER = '" & NuevaVersion & "'"
        Datos.Sql(Sql, , , True)
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

#End Region

End Class
