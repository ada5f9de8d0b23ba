' Upgrades the database schema one version step at a time and records each step in the VERSION
' table. Each step derives the next version from the shared MiVersion string and marks the stored
' version with a leading X while it works. It then applies its changes and writes the new version,
' leaving MiVersion advanced so the next step builds on it. Progress is shown in the Abriendo
' label and logged through Depura.
Imports Prinerex.Comun_Publico

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_656_657()
        Dim Mimi As String
        Dim MiNewVer As String
        Dim lVersion As Integer

        ' Characters 3 to 5 hold the numeric step and the first two are kept as a prefix, so
        ' "02656" gives 656+1=657 and MiNewVer "02657".
        lVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(lVersion, "000")

        'ponemos una X al comienzo, para que cualquier acceso sea desechado
        Mimi = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' The X-marked value stays stored until the final UPDATE runs, so a step that stops
        ' partway leaves the version marked.
        Sql(Mimi, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' When Iniciando7 is set, failing statements are skipped and the new version is still
        ' written; otherwise an error leaves the marked version in place.
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            Mimi = "FN_CAJA_ABIERTA"

            ' The function is dropped first so the CREATE below succeeds even when it already
            ' exists.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Mimi & "' AND TYPE = 'FN') DROP FUNCTION " & Mimi, "", False, True)

            ' Returns 1 when the caja's latest '01' row at or before the given date and hour has
            ' no later '99' row. If TPVOBLAPE is 'S', only that same day is checked; if no row
            ' matches, @CLAVE1 stays NULL and the result is 0.
            Sql("CREATE FUNCTION " & Mimi & "(@CAJA INT, @FECHA VARCHAR(10), @HORA DECIMAL(6,2)) " &
                "RETURNS INT " &
                "AS " &
                "BEGIN " &
                "DECLARE @VALOR INT, @CLAVE1 CHAR(3), @CLAVE2 CHAR(3) " &
                "SELECT TOP 1 @CLAVE1 = ISNULL(CLACAJ,'') FROM CAJ WHERE CLACAJ IN ('01','99') " &
                "   AND CAJCAJ = @CAJA AND ((FECCAJ < @FECHA AND DBO.FN_PAR('TPVOBLAPE') <> 'S') OR (FECCAJ = @FECHA AND HORCAJ <= @HORA)) " &
                "   ORDER BY FECCAJ DESC, HORCAJ DESC " &
                "SET @VALOR = 0 " &
                "IF @CLAVE1 = '01' " &
                " BEGIN " &
                "   /* DE MOMENTO LA DAMOS COMO ABIERTA */ " &
                "   SET @VALOR = 1 " &
                "   IF (SELECT DBO.FN_PAR('TPVOBLAPE')) = 'S' " &
                "    BEGIN " &
                "      SELECT TOP 1 @CLAVE2 = ISNULL(CLACAJ,'') FROM CAJ WHERE CLACAJ IN ('01','99') " &
                "         AND CAJCAJ = @CAJA AND (FECCAJ = @FECHA AND HORCAJ >= @HORA) " &
                "         ORDER BY FECCAJ, HORCAJ " &
                "      /* SI EL MISMO DIA YA SE HA HECHO EL CIERRE, ESTÁ CERRADA */ " &
                "      IF @CLAVE2 = '99' " &
                "         SET @VALOR = 0 " &
                "   END " &
                "   ELSE " &
                "   BEGIN " &
                "      SELECT TOP 1 @CLAVE2 = ISNULL(CLACAJ,'') FROM CAJ WHERE CLACAJ IN ('01','99') " &
                "         AND CAJCAJ = @CAJA AND (FECCAJ > @FECHA OR (FECCAJ = @FECHA AND HORCAJ >= @HORA)) " &
                "         ORDER BY FECCAJ, HORCAJ " &
                "      IF @CLAVE2 = '99' " &
                "         SET @VALOR = 0 " &
                "   END " &
                "END " &
                "RETURN @VALOR " &
                "END ", "", False, True)
        End If

        'Ya hemos actualizado su base de datos a la nueva versión
        MiVersion = MiNewVer
        ' MiVersion is updated before this write, so in-memory and stored versions match once the
        ' step ends.
        Mimi = "UPDATE VERSION SET VER = '" & MiNewVer & "'"
        Sql(Mimi, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub Version_655_656()
        Dim Mimi As String
        Dim MiNewVer As String
        Dim lVersion As Integer

        lVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(lVersion, "000")

        'ponemos una X al comienzo, para que cualquier acceso sea desechado
        Mimi = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(Mimi, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' This step makes no schema change and only advances the version number.
        If Iniciando7 Then On Error Resume Next

        'Ya hemos actualizado su base de datos a la nueva versión
        MiVersion = MiNewVer
        Mimi = "UPDATE VERSION SET VER = '" & MiNewVer & "'"
        Sql(Mimi, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
