' Upgrades the database by one version step and keeps the version number in step with it.
' Version_387_388 first stamps the VERSION row with a marked value and then adds the VPAGCOB and
' VPAGPAG amount columns. On SQL Server it also drops and recreates the delete, insert and update
' triggers on COB and PAG, which carry each row's amounts into the matching CAR or CPR row.
' Finally it writes the new version to VERSION and to MiVersion. MiVersion must hold the current
' version before the call, because the target number is derived from it.
Partial Public Class FR_INICIO
    Inherits Form


    ''' <summary>
    ''' Computes the target version from MiVersion: the first two characters are kept and characters
    ''' three to five are read as a number and incremented. For example, "AB387" becomes "AB388".
    ''' Every schema step runs through Sql, and the progress label is updated before and after the
    ''' work.
    ''' </summary>
    Sub Version_387_388()

        Dim NUEVAVER As String
        Dim VEROPC As Integer

        ' Val returns 0 for empty or non-numeric text. A MiVersion shorter than three characters
        ' therefore yields 1 here rather than failing.
        VEROPC = Val(Mid(MiVersion, 3, 3)) + 1
        ' Format with "000" pads to three digits, so 7 becomes "007". A value of 999 + 1 gives the
        ' four-digit "1000", which makes the version string one character longer.
        NUEVAVER = Mid(MiVersion, 1, 2) & Format(VEROPC, "000")

        ' The UPDATE has no WHERE, so it stamps every VERSION row with an 'X' before the current
        ' version. The stored value only returns to a plain version when the final UPDATE at the
        ' end of this method runs.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' Depura receives the old version, the new version and Glo_Catalogo, so the log shows
        ' which catalog was upgraded. The False argument is passed as the other version steps here
        ' pass it.
        Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
        ' Abriendo is the on-screen status label. It shows the catalog, the old version and the
        ' new version while the SQL below runs.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
        ' The wait cursor stays on through the long run of DDL statements that follows.
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and cursor before the SQL calls block the UI
        ' thread.
        Application.DoEvents()

        ' Errors are suppressed only when Iniciando7 is true. In that case any runtime error in
        ' the statements below is skipped and execution goes on with the next statement, so the
        ' version is still written at the end. When the flag is false, errors follow the method's
        ' normal error handling.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '#### 387_388
        If SqlServer Then
            ' NOT NULL DEFAULT 0 fills existing rows with 0. The triggers below subtract VPAGCOB
            ' and VPAGPAG from balances, and a NULL there would turn the balance itself NULL.
            ' Arregla_Sql gives a DECIMAL with no precision (19,6), as the other money columns,
            ' so these columns keep the cents.
            Sql(Arregla_Sql("ALTER TABLE COB ADD VPAGCOB DECIMAL NOT NULL DEFAULT 0"), "", False, True)
            ' VPAGPAG gets the same NOT NULL DEFAULT 0 treatment as VPAGCOB, because TR_PAG_DEL
            ' and TR_PAG_UPD subtract it from PAGCPR.
            Sql(Arregla_Sql("ALTER TABLE PAG ADD VPAGPAG DECIMAL NOT NULL DEFAULT 0"), "", False, True)
        Else
            ' Outside SQL Server, the columns are added without NOT NULL or a default, so existing
            ' rows keep NULL in them. No triggers are created for that engine in this method.
            Sql(Arregla_Sql("ALTER TABLE COB ADD VPAGCOB DECIMAL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE PAG ADD VPAGPAG DECIMAL"), "", False, True)
        End If

        ' Triggers exist only for SQL Server. Each trigger is dropped first when SYSOBJECTS lists
        ' it with TYPE 'TR', because CREATE TRIGGER fails if the name already exists. This also
        ' lets the step run again after a partial upgrade.
        If SqlServer Then
            ' SYSOBJECTS is matched by name and type 'TR', so an object of another type with the
            ' same name is left alone.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_COB_DEL' AND TYPE = 'TR') DROP TRIGGER TR_COB_DEL ", "", False, True)
            ' TR_COB_DEL runs three guards when FN_ESADMIN() returns 0. The first two block
            ' deleting a COB row linked to a CFC row or a CAC row with state 'X'. The third blocks
            ' a register row (CAJCOB > 0) dated another day, or whose FN_ULT_APE value is not
            ' after FN_ULT_CIE. After the guards, a CAR row of DOCCAR 'COB' is deleted when the
            ' deleted row has BDECOB 'T' and CAJCOB > 0. The remaining statements reverse what
            ' TR_COB_INS added.
            Sql("" &
                "CREATE TRIGGER TR_COB_DEL ON COB " &
                "FOR DELETE " &
                "AS " &
                "    SET NOCOUNT ON " &
                " DECLARE @MENJALMERA CHAR(150) " &
                "" &
                "IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM DELETED INNER JOIN CFC ON DELETED.DOCCOB = CFC.DOCCFC AND DELETED.TIPCOB = CFC.TIPCFC AND DELETED.CDCCOB = CFC.NUMCFC WHERE CFC.ESTCFC = 'X' ) > 0 " &
                " BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede borrar un cobro de una factura enlazada a contabilidad. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "END " &
                "IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM DELETED INNER JOIN CAC ON DELETED.DOCCOB = CAC.DOCCAC AND DELETED.TIPCOB = CAC.TIPCAC AND DELETED.CDCCOB = CAC.NUMCAC WHERE CAC.ESTCAC = 'X' ) > 0 " &
                " BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede borrar un cobro de un ticket/albarán facturado. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "END " &
                "/* SI NO ES ADMIN Y ES UN TICKET O ALBARÁN DE CAJA ENTONCES VEAMOS QUE LA CAJA ESTÉ ABIERTA */ " &
                "IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM DELETED WHERE ISNULL(CAJCOB,0) > 0 AND (DBO.FN_FECHA(DELETED.FECCOB) <> DBO.FN_FECHA(GETDATE()) OR DBO.FN_ULT_APE(DELETED.CAJCOB,DBO.FN_FECHA(DELETED.FECCOB),ISNULL(DELETED.HORCOB,0)) <= DBO.FN_ULT_CIE(DELETED.CAJCOB,DBO.FN_FECHA(DELETED.FECCOB),ISNULL(DELETED.HORCOB,0))) ) > 0 " &
                "BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. Caja no abierta. Operación no permitida. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "   RETURN " &
                "END " &
                "DELETE P " &
                "FROM CAR P " &
                "INNER JOIN DELETED ON P.TIPCAR = DELETED.TIPCOB AND P.CDCCAR = DELETED.CDCCOB " &
                "WHERE P.DOCCAR = 'COB' AND DELETED.BDECOB = 'T' AND DELETED.CAJCOB > 0  " &
                "" &
                "" &
                "/* ACTUALIZACIÓN DEL PAGCAR */ " &
                "" &
                "UPDATE CAR SET PAGCAR = PAGCAR - DELETED.IMPCOB, MODCAR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') NOT IN ('UN','31','34','35')  " &
                "UPDATE CAR SET IMPCAR = IMPCAR - DELETED.IMPCOB, MODCAR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') = 'UN'  " &
                "UPDATE CAR SET GASCAR = GASCAR - DELETED.IMPCOB, MODCAR = 'S', SGACAR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') = '34'  " &
                "UPDATE CAR SET GASCAR = GASCAR - DELETED.IMPCOB, MODCAR = 'S', SGACAR = 'N' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') = '35'  " &
                "" &
                "UPDATE CAR SET IMPCAR = IMPCAR - DELETED.VIMPCOB, PAGCAR = PAGCAR - DELETED.VPAGCOB, GASCAR = GASCAR - DELETED.VGASCOB, MODCAR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') = '77' ", "", False, True)


            ' The insert trigger is replaced in the same way as the delete trigger.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_COB_INS' AND TYPE = 'TR') DROP TRIGGER TR_COB_INS ", "", False, True)
            ' TR_COB_INS first rolls back if any inserted row has no CAR row with the same DOC,
            ' TIP, CDC and NRC keys; this check has no FN_ESADMIN condition. The register check
            ' differs from the delete trigger: the date test applies only when FN_PAR('HUE') is
            ' not 'N', while the FN_ULT_APE/FN_ULT_CIE test always applies.
            Sql("" &
                "CREATE TRIGGER TR_COB_INS ON COB " &
                "FOR INSERT " &
                "AS " &
                "    SET NOCOUNT ON" &
                " DECLARE @MENJALMERA CHAR(150) " &
                "" &
                "IF (SELECT COUNT(*) FROM INSERTED LEFT OUTER JOIN CAR ON CAR.DOCCAR = INSERTED.DOCCOB AND CAR.TIPCAR = INSERTED.TIPCOB AND CAR.CDCCAR = INSERTED.CDCCOB AND CAR.NRCCAR = INSERTED.NRCCOB WHERE CAR.DOCCAR IS NULL) > 0 " &
                " BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede insertar un cobro de un recibo no existente. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "END " &
                "/* SI NO ES ADMIN Y ES UN TICKET O ALBARÁN DE CAJA ENTONCES VEAMOS QUE LA CAJA ESTÉ ABIERTA */ " &
                "IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM INSERTED WHERE ISNULL(CAJCOB,0) > 0 AND ((DBO.FN_PAR('HUE') <> 'N' AND DBO.FN_FECHA(INSERTED.FECCOB) <> DBO.FN_FECHA(GETDATE()) ) OR DBO.FN_ULT_APE(INSERTED.CAJCOB,DBO.FN_FECHA(INSERTED.FECCOB),ISNULL(INSERTED.HORCOB,0)) <= DBO.FN_ULT_CIE(INSERTED.CAJCOB,DBO.FN_FECHA(INSERTED.FECCOB),ISNULL(INSERTED.HORCOB,0))) ) > 0 " &
                "BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. Caja no abierta. Operación no permitida. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "   RETURN " &
                "END " &
                "/* ESTO ES PARA CELDA CUANDO COBRAN DE MÁS CON UN TALÓN ALGO QUE ESTÁ DEVUELTO SOBREENTENDEMOS QUE LO QUE SUPERA SON LOS GASTOS */ " &
                "UPDATE CAR SET SGACAR = 'S', GASCAR = INSERTED.IMPCOB - (IMPCAR - PAGCAR) " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE CAR.ESTCAR = 'D' AND CAR.SGACAR = 'N' AND INSERTED.IMPCOB > (IMPCAR - PAGCAR) " &
                "" &
                "" &
                "/* ACTUALIZACIÓN DEL PAGCAR */ " &
                "" &
                "UPDATE CAR SET PAGCAR = PAGCAR + I.IMPCOB, MODCAR = 'S' " &
                "FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(IMPCOB) AS IMPCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') NOT IN ('UN','31','34','35') GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I " &
                "INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR " &
                "UPDATE CAR SET IMPCAR = IMPCAR + I.IMPCOB, MODCAR = 'S' " &
                "FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(IMPCOB) AS IMPCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') = 'UN' GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I " &
                "INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR " &
                "UPDATE CAR SET VA0CAR = SUBSTRING(OBSCOB,17,3), VA1CAR = SUBSTRING(OBSCOB,21,1), VA2CAR = SUBSTRING(OBSCOB,23,7), VA3CAR = SUBSTRING(OBSCOB,31,2) " &
                "   FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE INSERTED.OBSCOB LIKE 'RECEPCION TALON%' AND ISNUMERIC(SUBSTRING(OBSCOB,23,7)) = 1 AND ISNUMERIC(SUBSTRING(OBSCOB,31,2)) = 1 " &
                "UPDATE CAR SET GASCAR = GASCAR + I.IMPCOB, MODCAR = 'S', SGACAR = 'S' " &
                "FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(IMPCOB) AS IMPCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') = '34' GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I " &
                "INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR " &
                "UPDATE CAR SET GASCAR = GASCAR + I.IMPCOB, MODCAR = 'S', SGACAR = 'N' " &
                "FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(IMPCOB) AS IMPCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') = '35' GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I " &
                "INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR " &
                "UPDATE CAR SET ESTCAR = 'D', MODCAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = '33' " &
                "UPDATE CAR SET UFMCAR = FECCOB, MODCAR = 'S', BDECAR = BDECOB " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE (ISNULL(UFMCAR,'01/01/1900') = '01/01/1900' OR FECCOB > UFMCAR) " &
                "" &
                "/* OPECOB 77 MODIFICACIONES DE CARTERA CON MOVIMIENTOS DE COB */ " &
                "UPDATE CAR SET FEVCAR = INSERTED.FEVCOB, MODCAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND ISNULL(FEVCOB,'01/01/1900') <> '01/01/1900' " &
                "UPDATE CAR SET FPACAR = CAST(SUBSTRING(INSERTED.OBSCOB,5,3) AS INT), MODCAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND SUBSTRING(INSERTED.OBSCOB,1,4) = 'FPA:' AND ISNUMERIC(SUBSTRING(INSERTED.OBSCOB,5,3)) = 1 AND ISNUMERIC(LTRIM(RTRIM(SUBSTRING(INSERTED.OBSCOB,5,3))) + '.0e0') = 1 " &
                "UPDATE CAR SET ESTCAR = SUBSTRING(INSERTED.OBSCOB,5,1), MODCAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND SUBSTRING(INSERTED.OBSCOB,1,4) = 'EST:' AND SUBSTRING(INSERTED.OBSCOB,5,3) <> '' " &
                "UPDATE CAR SET SGACAR = SUBSTRING(INSERTED.OBSCOB,5,1), MODCAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND SUBSTRING(INSERTED.OBSCOB,1,4) = 'SGA:' AND SUBSTRING(INSERTED.OBSCOB,5,3) <> '' " &
                "UPDATE CAR SET IMPCAR = IMPCAR + I.VIMPCOB, PAGCAR = PAGCAR + I.VPAGCOB, GASCAR = GASCAR + I.VGASCOB, MODCAR = 'S' " &
                "FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(VIMPCOB) AS VIMPCOB, SUM(VPAGCOB) AS VPAGCOB, SUM(VGASCOB) AS VGASCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') = '77' GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I " &
                "INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR ", "", False, True)

            ' The update trigger is dropped before being recreated, as for the other triggers.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_COB_UPD' AND TYPE = 'TR') DROP TRIGGER TR_COB_UPD ", "", False, True)
            ' TR_COB_UPD repeats the receipt existence check for the new rows. It applies the
            ' register check to both the old and the new rows. Both register checks are skipped
            ' whenever the UPDATE statement names DOCCOB or CDCCOB, even if their values do not
            ' change.
            Sql("" &
                "CREATE TRIGGER TR_COB_UPD ON COB " &
                "FOR UPDATE " &
                "AS " &
                "    SET NOCOUNT ON" &
                " DECLARE @MENJALMERA CHAR(150) " &
                "" &
                "IF (SELECT COUNT(*) FROM INSERTED LEFT OUTER JOIN CAR ON CAR.DOCCAR = INSERTED.DOCCOB AND CAR.TIPCAR = INSERTED.TIPCOB AND CAR.CDCCAR = INSERTED.CDCCOB AND CAR.NRCCAR = INSERTED.NRCCOB WHERE CAR.DOCCAR IS NULL) > 0 " &
                " BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede modificar un cobro de un recibo no existente. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "END " &
                "/* SI NO ES ADMIN Y ES UN TICKET O ALBARÁN DE CAJA ENTONCES VEAMOS QUE LA CAJA ESTÉ ABIERTA */ " &
                "IF NOT (UPDATE(DOCCOB) OR UPDATE(CDCCOB)) AND (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM DELETED WHERE ISNULL(CAJCOB,0) > 0 AND (DBO.FN_FECHA(DELETED.FECCOB) <> DBO.FN_FECHA(GETDATE()) OR DBO.FN_ULT_APE(DELETED.CAJCOB,DBO.FN_FECHA(DELETED.FECCOB),ISNULL(DELETED.HORCOB,0)) <= DBO.FN_ULT_CIE(DELETED.CAJCOB,DBO.FN_FECHA(DELETED.FECCOB),ISNULL(DELETED.HORCOB,0))) ) > 0 " &
                "BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. Caja no abierta. Operación no permitida. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "   RETURN " &
                "END " &
                "/* SI NO ES ADMIN Y ES UN TICKET O ALBARÁN DE CAJA ENTONCES VEAMOS QUE LA CAJA ESTÉ ABIERTA */ " &
                "IF NOT (UPDATE(DOCCOB) OR UPDATE(CDCCOB)) AND (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM INSERTED WHERE ISNULL(CAJCOB,0) > 0 AND (DBO.FN_FECHA(INSERTED.FECCOB) <> DBO.FN_FECHA(GETDATE()) OR DBO.FN_ULT_APE(INSERTED.CAJCOB,DBO.FN_FECHA(INSERTED.FECCOB),ISNULL(INSERTED.HORCOB,0)) <= DBO.FN_ULT_CIE(INSERTED.CAJCOB,DBO.FN_FECHA(INSERTED.FECCOB),ISNULL(INSERTED.HORCOB,0))) ) > 0 " &
                "BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. Caja no abierta. Operación no permitida. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "   RETURN " &
                "END " &
                "" &
                "/* ACTUALIZACIÓN DEL PAGCAR */ " &
                "" &
                "UPDATE CAR SET PAGCAR = PAGCAR - DELETED.IMPCOB, MODCAR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') NOT IN ('UN','31','34','35')  " &
                "UPDATE CAR SET PAGCAR = PAGCAR + INSERTED.IMPCOB, MODCAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') NOT IN ('UN','31','34','35') " &
                "UPDATE CAR SET IMPCAR = IMPCAR - DELETED.IMPCOB, MODCAR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') = 'UN' " &
                "UPDATE CAR SET IMPCAR = IMPCAR + INSERTED.IMPCOB, MODCAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = 'UN' " &
                "UPDATE CAR SET VA0CAR = SUBSTRING(OBSCOB,17,3), VA1CAR = SUBSTRING(OBSCOB,21,1), VA2CAR = SUBSTRING(OBSCOB,23,7), VA3CAR = SUBSTRING(OBSCOB,31,2) " &
                "   FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE INSERTED.OBSCOB LIKE 'RECEPCION TALON%' AND ISNUMERIC(SUBSTRING(OBSCOB,23,7)) = 1 AND ISNUMERIC(SUBSTRING(OBSCOB,31,2)) = 1 " &
                "UPDATE CAR SET GASCAR = GASCAR - DELETED.IMPCOB, MODCAR = 'S', SGACAR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') = '34' " &
                "UPDATE CAR SET GASCAR = GASCAR - DELETED.IMPCOB, MODCAR = 'S', SGACAR = 'N' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') = '35' " &
                "UPDATE CAR SET GASCAR = GASCAR + INSERTED.IMPCOB, MODCAR = 'S', SGACAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = '34' " &
                "UPDATE CAR SET GASCAR = GASCAR + INSERTED.IMPCOB, MODCAR = 'S', SGACAR = 'N' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = '35' " &
                "" &
                "UPDATE CAR SET IMPCAR = IMPCAR + INSERTED.VIMPCOB, PAGCAR = PAGCAR + INSERTED.VPAGCOB, GASCAR = GASCAR + INSERTED.VGASCOB, MODCAR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(INSERTED.OPECOB,'00') = '77' " &
                "UPDATE CAR SET IMPCAR = IMPCAR - DELETED.VIMPCOB, PAGCAR = PAGCAR - DELETED.VPAGCOB, GASCAR = GASCAR - DELETED.VGASCOB, MODCAR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR " &
                "   WHERE ISNULL(DELETED.OPECOB,'00') = '77' ", "", False, True)

            ' TRIGGER DE PAG
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PAG_DEL' AND TYPE = 'TR') DROP TRIGGER TR_PAG_DEL ", "", False, True)
            ' TR_PAG_DEL has no guards. It reverses a PAG row against the CPR row with the same
            ' keys: PAGCPR for the default OPEPAG codes, IMPCPR for 'UN', and all three totals for
            ' '77' using VIMPPAG, VPAGPAG and VGASPAG. Codes '34' and '35' have no GASCPR step
            ' here, unlike the COB triggers, so they change no CPR total.
            Sql("" &
                "CREATE TRIGGER TR_PAG_DEL ON PAG " &
                "FOR DELETE " &
                "AS " &
                "    SET NOCOUNT ON" &
                " DECLARE @MENJALMERA CHAR(150)  " &
                "" &
                "/* ACTUALIZACIÓN DEL PAGCPR */ " &
                "" &
                "UPDATE CPR SET PAGCPR = PAGCPR - DELETED.IMPPAG, MODCPR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(DELETED.OPEPAG,'00') NOT IN ('UN','31','34','35') " &
                "UPDATE CPR SET IMPCPR = IMPCPR - DELETED.IMPPAG, MODCPR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(DELETED.OPEPAG,'00') = 'UN' " &
                "" &
                "UPDATE CPR SET IMPCPR = IMPCPR - DELETED.VIMPPAG, PAGCPR = PAGCPR - DELETED.VPAGPAG, GASCPR = GASCPR - DELETED.VGASPAG, MODCPR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(DELETED.OPEPAG,'00') = '77' ", "", False, True)

            ' The PAG insert trigger is dropped if present so that the CREATE below can run.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PAG_INS' AND TYPE = 'TR') DROP TRIGGER TR_PAG_INS ", "", False, True)
            ' TR_PAG_INS requires a matching CPR row except for OPEPAG '10'. A '10' row without a
            ' match passes the check, and the inner joins below then leave CPR untouched for it.
            ' The '77' handling mirrors TR_COB_INS: a FEVPAG copy, 'FPA:', 'EST:' and 'SGA:'
            ' instructions, and the V amounts. Here the amounts join INSERTED directly rather than
            ' summing per key first.
            Sql("" &
                "CREATE TRIGGER TR_PAG_INS ON PAG " &
                "FOR INSERT " &
                "AS " &
                "    SET NOCOUNT ON" &
                " DECLARE @MENJALMERA CHAR(150) " &
                "" &
                "IF (SELECT COUNT(*) FROM INSERTED LEFT OUTER JOIN CPR ON CPR.DOCCPR = INSERTED.DOCPAG AND CPR.TIPCPR = INSERTED.TIPPAG AND CPR.CDPCPR = INSERTED.CDPPAG AND CPR.NRCCPR = INSERTED.NRCPAG " &
                "    WHERE ISNULL(INSERTED.OPEPAG,'00') <> '10' AND CPR.DOCCPR IS NULL) > 0 " &
                " BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede insertar un pago de un recibo no existente. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "END " &
                "" &
                "/* ACTUALIZACIÓN DEL PAGCPR */ " &
                "" &
                "UPDATE CPR SET PAGCPR = PAGCPR + INSERTED.IMPPAG, MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') NOT IN ('UN','31','34','35') " &
                "UPDATE CPR SET IMPCPR = IMPCPR + INSERTED.IMPPAG, MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') = 'UN' " &
                "" &
                "/* OPEPAG 77 MODIFICACIONES DE CPRTERA CON MOVIMIENTOS DE PAG */ " &
                "UPDATE CPR SET FEVCPR = INSERTED.FEVPAG, MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND ISNULL(FEVPAG,'01/01/1900') <> '01/01/1900' " &
                "UPDATE CPR SET FPACPR = CAST(SUBSTRING(INSERTED.OBSPAG,5,3) AS INT), MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND SUBSTRING(INSERTED.OBSPAG,1,4) = 'FPA:' AND ISNUMERIC(SUBSTRING(INSERTED.OBSPAG,5,3)) = 1 AND ISNUMERIC(LTRIM(RTRIM(SUBSTRING(INSERTED.OBSPAG,5,3))) + '.0e0') = 1 " &
                "UPDATE CPR SET ESTCPR = SUBSTRING(INSERTED.OBSPAG,5,1), MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND SUBSTRING(INSERTED.OBSPAG,1,4) = 'EST:' AND SUBSTRING(INSERTED.OBSPAG,5,3) <> '' " &
                "UPDATE CPR SET SGACPR = SUBSTRING(INSERTED.OBSPAG,5,1), MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND SUBSTRING(INSERTED.OBSPAG,1,4) = 'SGA:' AND SUBSTRING(INSERTED.OBSPAG,5,3) <> '' " &
                "UPDATE CPR SET IMPCPR = IMPCPR + INSERTED.VIMPPAG, PAGCPR = PAGCPR + INSERTED.VPAGPAG, GASCPR = GASCPR + INSERTED.VGASPAG, MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' ", "", False, True)

            ' The PAG update trigger is replaced after the insert trigger, which completes the set
            ' of six triggers.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PAG_UPD' AND TYPE = 'TR') DROP TRIGGER TR_PAG_UPD ", "", False, True)
            ' In TR_PAG_UPD, both checks apply only when FN_ESADMIN() returns 0. The state check
            ' joins old and new rows on all four keys, so an update that changes a key escapes it.
            ' The balance steps reverse each old row and apply the new one for the default codes,
            ' 'UN' and '77'.
            Sql("" &
                "CREATE TRIGGER TR_PAG_UPD ON PAG " &
                "FOR UPDATE " &
                "AS " &
                "    SET NOCOUNT ON" &
                " DECLARE @MENJALMERA CHAR(150) " &
                "" &
                "IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM INSERTED LEFT OUTER JOIN CPR ON CPR.DOCCPR = INSERTED.DOCPAG AND CPR.TIPCPR = INSERTED.TIPPAG AND CPR.CDPCPR = INSERTED.CDPPAG AND CPR.NRCCPR = INSERTED.NRCPAG WHERE CPR.DOCCPR IS NULL) > 0 " &
                " BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede modificar un pago de un recibo no existente. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "END " &
                "IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM INSERTED INNER JOIN DELETED ON INSERTED.DOCPAG = DELETED.DOCPAG AND INSERTED.TIPPAG = DELETED.TIPPAG AND INSERTED.CDPPAG = DELETED.CDPPAG AND INSERTED.NRCPAG = DELETED.NRCPAG WHERE DELETED.ESTCPAG <> INSERTED.ESTCPAG ) > 0 " &
                " BEGIN " &
                "   SET @MENJALMERA = 'Jalmera: ### Aviso. No puede cambiar el estado del pago. ###'+CHAR(13) " &
                "   RAISERROR (@MENJALMERA, 16, 1) " &
                "   ROLLBACK TRANSACTION " &
                "   RETURN " &
                "END " &
                "" &
                "/* ACTUALIZACIÓN DEL PAGCPR */ " &
                "" &
                "UPDATE CPR SET PAGCPR = PAGCPR - DELETED.IMPPAG, MODCPR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(DELETED.OPEPAG,'00') NOT IN ('UN','31','34','35') " &
                "UPDATE CPR SET PAGCPR = PAGCPR + INSERTED.IMPPAG, MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') NOT IN ('UN','31','34','35') " &
                "UPDATE CPR SET IMPCPR = IMPCPR - DELETED.IMPPAG, MODCPR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(DELETED.OPEPAG,'00') = 'UN' " &
                "UPDATE CPR SET IMPCPR = IMPCPR + INSERTED.IMPPAG, MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') = 'UN' " &
                "UPDATE CPR SET IMPCPR = IMPCPR + INSERTED.VIMPPAG, PAGCPR = PAGCPR + INSERTED.VPAGPAG, GASCPR = GASCPR + INSERTED.VGASPAG, MODCPR = 'S' " &
                "FROM INSERTED " &
                "INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' " &
                "UPDATE CPR SET IMPCPR = IMPCPR - DELETED.VIMPPAG, PAGCPR = PAGCPR - DELETED.VPAGPAG, GASCPR = GASCPR - DELETED.VGASPAG, MODCPR = 'S' " &
                "FROM DELETED " &
                "INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR " &
                "   WHERE ISNULL(DELETED.OPEPAG,'00') = '77' ", "", False, True)

        End If


        ' MiVersion is updated in memory before the database, so later code in this run sees the
        ' new version.
        MiVersion = NUEVAVER
        ' The UPDATE again has no WHERE and replaces the 'X'-marked value in every VERSION row.
        ' When errors were being suppressed, this line still runs after a failed step.
        Sql("UPDATE VERSION SET VER = '" & NUEVAVER & "'", "", False, True)

        ' The label shows the new version. DoEvents then repaints it, because the method leaves no
        ' other chance for a refresh.
        Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
        Application.DoEvents()

    End Sub


End Class
