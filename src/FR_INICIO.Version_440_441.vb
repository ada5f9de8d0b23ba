' Upgrades the database by one version step by rebuilding the triggers that keep CAR and CPR
' balances in step with their COB and PAG movement rows. The one method first writes the current
' version, prefixed with 'X', to the VERSION table and shows progress on the Abriendo label. Only
' when SqlServer is set does it then drop and recreate three triggers on COB that post into CAR
' and three on PAG that post into CPR. At the end it stores the incremented version in MiVersion
' and in the VERSION table. Because of this order, a run that leaves early keeps the 'X'-prefixed
' value in the table instead of the new version.
Imports Prinerex.Comun_Publico
Imports Prinerex.Datos
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Security.Cryptography
Imports System.Management
Imports System.Net.Mail
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits Form

    ''' <summary>
    ''' Reads and updates the shared MiVersion, and also reads Glo_Catalogo, SqlServer and
    ''' Iniciando7 and writes the form's Abriendo label. MiVersion must hold the version being
    ''' upgraded from, because the new number is computed from it.
    ''' </summary>
    Public Sub Version_440_441()

        Dim MiNewVersion As String
        Dim siguiente As Integer
        ' Takes characters 3 to 5 of MiVersion as the step number and adds one. For "AB440",
        ' Val("440") gives 440 and siguiente becomes 441. Val reads only leading digits, so "44x"
        ' gives 44, and a non-numeric start gives 0 and a next step of 1.
        siguiente = Val(Mid(MiVersion, 3, 3)) + 1

        ' Keeps the first two characters and pads the step to three digits, so "AB440" becomes
        ' "AB441" and a step of 7 becomes "007". A step of 999 formats as "1000", which makes the
        ' string one character longer.
        MiNewVersion = Mid(MiVersion, 1, 2) & Format(siguiente, "000")

        ' The 'X' prefix makes the stored value differ from any finished version number. The same
        ' row gets the plain new version only after every trigger statement has been sent, so a
        ' run that stops early leaves "XAB440" in the table.
        Dim Xs As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim xValues As String = ""
        ' Bloquea False and ir_a_Error True are the same flag values that every later Sql call in
        ' this method passes as literals.
        Dim Bloquea As Boolean = False
        Dim ir_a_Error As Boolean = True

        Sql(Xs, xValues, Bloquea, ir_a_Error)

        Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)

        ' Visualización en pantalla
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " _
                         & MiVersion & " a " & MiNewVersion & ". Espere..."

        ' Shows the wait cursor and lets the message loop run, so the label text is painted before
        ' the long series of blocking SQL calls starts.
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then
            ' Once executed, On Error Resume Next stays active for the rest of the procedure. When
            ' Iniciando7 is true, a run-time error in any later statement is skipped and the
            ' method still writes the new version. When it is false, such an error leaves the
            ' method before the version is written.
            On Error Resume Next
        End If

        ' Trigger DDL is sent only for SQL Server. On any other back end the method only advances
        ' the version number.
        If SqlServer Then

            Dim sSql As String

            ' AÑADIR TRIGGERS
            sSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_COB_DEL' AND TYPE = 'TR') DROP TRIGGER TR_COB_DEL "
            ' CREATE TRIGGER fails if a trigger with that name already exists. Each trigger is
            ' therefore dropped first when SYSOBJECTS lists it with type 'TR', which lets this
            ' step run again on a database that already has a copy.
            Sql(sSql, "", False, True)

            ' TR_COB_DEL checks three conditions before changing anything, and they apply only
            ' when DBO.FN_ESADMIN() returns 0. The delete is rolled back with a severity 16 error
            ' if any deleted row: matches a CFC row with ESTCFC 'X', matches a CAC row with ESTCAC
            ' 'X', or has CAJCOB above zero together with a FECCOB that is not today or an
            ' FN_ULT_APE result not greater than its FN_ULT_CIE result. The RETURN after each
            ' ROLLBACK stops the rest of the trigger from running.
            sSql = "CREATE TRIGGER TR_COB_DEL ON COB FOR DELETE AS" _
                & "     SET NOCOUNT ON " _
                & " DECLARE @MENJALMERA CHAR(150)" _
                & " IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM DELETED INNER JOIN CFC " _
                & "     ON DELETED.DOCCOB = CFC.DOCCFC AND DELETED.TIPCOB = CFC.TIPCFC AND DELETED.CDCCOB = CFC.NUMCFC " _
                & "     WHERE CFC.ESTCFC = 'X' ) > 0 " _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede borrar un cobro de una factura enlazada a contabilidad. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & "     RETURN" _
                & " END" _
                & " IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM DELETED INNER JOIN CAC " _
                & "     ON DELETED.DOCCOB = CAC.DOCCAC AND DELETED.TIPCOB = CAC.TIPCAC AND DELETED.CDCCOB = CAC.NUMCAC " _
                & "     WHERE CAC.ESTCAC = 'X' ) > 0 " _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede borrar un cobro de un ticket/albarán facturado. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & "     RETURN" _
                & " END" _
                & " /* SI NO ES ADMIN Y ES UN TICKET O ALBARÁN DE CAJA ENTONCES VEAMOS QUE LA CAJA ESTÉ ABIERTA */" _
                & " IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM DELETED WHERE ISNULL(CAJCOB,0) > 0 AND (DBO.FN_FECHA(DELETED.FECCOB) <> DBO.FN_FECHA(GETDATE()) " _
                & "     OR DBO.FN_ULT_APE(DELETED.CAJCOB,DBO.FN_FECHA(DELETED.FECCOB),ISNULL(DELETED.HORCOB,0)) <= DBO.FN_ULT_CIE(DELETED.CAJCOB,DBO.FN_FECHA(DELETED.FECCOB),ISNULL(DELETED.HORCOB,0))) ) > 0" _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. Caja no abierta. Operación no permitida. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & "     RETURN" _
                & " END" _
                & " DELETE P FROM CAR P INNER JOIN DELETED ON P.TIPCAR = DELETED.TIPCOB AND P.CDCCAR = DELETED.CDCCOB " _
                & "     WHERE P.DOCCAR = 'COB' AND DELETED.BDECOB = 'T' AND DELETED.CAJCOB > 0 " _
                & " /* ACTUALIZACIÓN DEL PAGCAR */" _
                & " UPDATE CAR SET PAGCAR = PAGCAR - DELETED.IMPCOB, MODCAR = 'S'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR " _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') NOT IN ('UN','31','34','35') " _
                & " UPDATE CAR SET IMPCAR = IMPCAR - DELETED.IMPCOB, MODCAR = 'S'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR " _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') = 'UN' " _
                & " UPDATE CAR SET GASCAR = GASCAR - DELETED.IMPCOB, MODCAR = 'S', SGACAR = 'S'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR " _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') = '34' " _
                & " UPDATE CAR SET GASCAR = GASCAR - DELETED.IMPCOB, MODCAR = 'S', SGACAR = 'N'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR " _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') = '35' " _
                & " UPDATE CAR SET IMPCAR = IMPCAR - DELETED.VIMPCOB, PAGCAR = PAGCAR - DELETED.VPAGCOB, GASCAR = GASCAR - DELETED.VGASCOB, MODCAR = 'S'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR " _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') = '77' AND (ISNULL(DELETED.VIMPCOB,0) <> 0 OR ISNULL(DELETED.VPAGCOB,0) <> 0 OR ISNULL(DELETED.VGASCOB,0) <> 0) "

            ' After its checks, TR_COB_DEL deletes CAR rows with DOCCAR 'COB' that match a deleted
            ' row having BDECOB 'T' and CAJCOB above zero. It then undoes each amount according to
            ' OPECOB, with NULL read as '00'. Codes other than UN, 31, 34 and 35 lower PAGCAR; UN
            ' lowers IMPCAR; 34 and 35 lower GASCAR and set SGACAR to 'S' or 'N'; 77 subtracts
            ' VIMPCOB, VPAGCOB and VGASCOB. Code 31 changes no amount. For example, deleting a 20
            ' row with NULL OPECOB from a CAR at PAGCAR 60 leaves PAGCAR at 40.
            Sql(sSql, "", False, True)

            ' The insert trigger built next rejects any inserted row that has no CAR row matching
            ' on the document, type, CDC and NRC columns. For non-admin users it also rejects rows
            ' with CAJCOB above zero when FN_ULT_APE is not greater than FN_ULT_CIE. It rejects
            ' such rows when FECCOB is not today as well, but that date test applies only while
            ' DBO.FN_PAR('HUE') returns something other than 'N'.
            sSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_COB_INS' AND TYPE = 'TR') DROP TRIGGER TR_COB_INS "
            Sql(sSql, "", False, True)

            ' TR_COB_INS posts in a fixed order. The overpayment step runs before PAGCAR rises, so
            ' IMPCAR - PAGCAR is still the balance before this payment. With IMPCAR 100, PAGCAR 30
            ' and IMPCOB 85 on a CAR with ESTCAR 'D' and SGACAR 'N', GASCAR becomes 15 and SGACAR
            ' becomes 'S'. Amounts then go to PAGCAR, to IMPCAR for UN, or to GASCAR for 34 and
            ' 35. These updates sum INSERTED per key with GROUP BY, so several rows for one CAR in
            ' a single statement all add up. Code 31 sets ESTCAR to 'R' and code 33 sets it to
            ' 'D'.
            sSql = "CREATE TRIGGER TR_COB_INS ON COB FOR INSERT AS" _
                & "     SET NOCOUNT ON" _
                & " DECLARE @MENJALMERA CHAR(150)" _
                & " IF (SELECT COUNT(*) FROM INSERTED LEFT OUTER JOIN CAR ON " _
                & "     CAR.DOCCAR = INSERTED.DOCCOB AND CAR.TIPCAR = INSERTED.TIPCOB " _
                & "     AND CAR.CDCCAR = INSERTED.CDCCOB AND CAR.NRCCAR = INSERTED.NRCCOB" _
                & "     WHERE CAR.DOCCAR IS NULL) > 0 " _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede insertar un cobro de un recibo no existente. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & " END" _
                & " /* SI NO ES ADMIN Y ES UN TICKET O ALBARÁN DE CAJA ENTONCES VEAMOS QUE LA CAJA ESTÉ ABIERTA */" _
                & " IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM INSERTED WHERE ISNULL(CAJCOB,0) > 0 AND ((DBO.FN_PAR('HUE') <> 'N' " _
                & "     AND DBO.FN_FECHA(INSERTED.FECCOB) <> DBO.FN_FECHA(GETDATE()) ) OR DBO.FN_ULT_APE(INSERTED.CAJCOB,DBO.FN_FECHA(INSERTED.FECCOB),ISNULL(INSERTED.HORCOB,0)) <= DBO.FN_ULT_CIE(INSERTED.CAJCOB,DBO.FN_FECHA(INSERTED.FECCOB),ISNULL(INSERTED.HORCOB,0))) ) > 0" _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. Caja no abierta. Operación no permitida. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & "     RETURN" _
                & " END" _
                & " /* ESTO ES PARA NORVALIA CUANDO COBRAN DE MÁS CON UN TALÓN ALGO QUE ESTÁ DEVUELTO SOBREENTENDEMOS QUE LO QUE SUPERA SON LOS GASTOS */" _
                & " UPDATE CAR SET SGACAR = 'S', GASCAR = INSERTED.IMPCOB - (IMPCAR - PAGCAR) FROM INSERTED INNER JOIN CAR ON " _
                & "     INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR " _
                & "     AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE CAR.ESTCAR = 'D' AND CAR.SGACAR = 'N' AND INSERTED.IMPCOB > (IMPCAR - PAGCAR)" _
                & " /* ACTUALIZACIÓN DEL PAGCAR */" _
                & " UPDATE CAR SET PAGCAR = PAGCAR + I.IMPCOB, MODCAR = 'S'" _
                & "     FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(IMPCOB) AS IMPCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') NOT IN ('UN','31','34','35') GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I" _
                & "     INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR" _
                & " UPDATE CAR SET IMPCAR = IMPCAR + I.IMPCOB, MODCAR = 'S'" _
                & "     FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(IMPCOB) AS IMPCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') = 'UN' GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR " _
                & "     AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR" _
                & " UPDATE CAR SET VA0CAR = SUBSTRING(OBSCOB,17,3), VA1CAR = SUBSTRING(OBSCOB,21,1), VA2CAR = SUBSTRING(OBSCOB,23,7), VA3CAR = SUBSTRING(OBSCOB,31,2)" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE INSERTED.OBSCOB LIKE 'RECEPCION TALON%' AND ISNUMERIC(SUBSTRING(OBSCOB,23,7)) = 1 AND ISNUMERIC(SUBSTRING(OBSCOB,31,2)) = 1" _
                & " UPDATE CAR SET ESTCAR = 'R', MODCAR = 'S' FROM INSERTED INNER JOIN CAR ON " _
                & "     INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR " _
                & "     AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '31'" _
                & " UPDATE CAR SET GASCAR = GASCAR + I.IMPCOB, MODCAR = 'S', SGACAR = 'S'" _
                & "     FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(IMPCOB) AS IMPCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') = '34' GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR" _
                & "     AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR" _
                & " UPDATE CAR SET GASCAR = GASCAR + I.IMPCOB, MODCAR = 'S', SGACAR = 'N'" _
                & "     FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(IMPCOB) AS IMPCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') = '35' GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR" _
                & "     AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR" _
                & " UPDATE CAR SET ESTCAR = 'D', MODCAR = 'S' FROM INSERTED INNER JOIN CAR ON " _
                & "     INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR AND INSERTED.CDCCOB = CAR.CDCCAR " _
                & "     AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '33'" _
                & " UPDATE CAR SET UFMCAR = FECCOB, MODCAR = 'S', BDECAR = BDECOB" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE (ISNULL(UFMCAR,'01/01/1900') = '01/01/1900' OR FECCOB > UFMCAR)" _
                & " /* OPECOB 77 MODIFICACIONES DE CARTERA CON MOVIMIENTOS DE COB */" _
                & " UPDATE CAR SET FEVCAR = INSERTED.FEVCOB, MODCAR = 'S'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND ISNULL(FEVCOB,'01/01/1900') <> '01/01/1900' " _
                & " UPDATE CAR SET FPACAR = CAST(SUBSTRING(INSERTED.OBSCOB,5,3) AS INT), MODCAR = 'S'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND SUBSTRING(INSERTED.OBSCOB,1,4) = 'FPA:' AND ISNUMERIC(SUBSTRING(INSERTED.OBSCOB,5,3)) = 1 AND ISNUMERIC(LTRIM(RTRIM(SUBSTRING(INSERTED.OBSCOB,5,3))) + '.0e0') = 1 " _
                & " UPDATE CAR SET SGACAR = SUBSTRING(INSERTED.OBSCOB,5,1), MODCAR = 'S'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND SUBSTRING(INSERTED.OBSCOB,1,4) = 'SGA:' AND SUBSTRING(INSERTED.OBSCOB,5,3) <> '' " _
                & " UPDATE CAR SET IMPCAR = IMPCAR + I.VIMPCOB, PAGCAR = PAGCAR + I.VPAGCOB, GASCAR = GASCAR + I.VGASCOB, MODCAR = 'S'" _
                & "     FROM (SELECT DOCCOB, TIPCOB, CDCCOB, NRCCOB, SUM(VIMPCOB) AS VIMPCOB, SUM(VPAGCOB) AS VPAGCOB, SUM(VGASCOB) AS VGASCOB FROM INSERTED WHERE ISNULL(OPECOB,'00') = '77' AND (ISNULL(VIMPCOB,0) <> 0 OR ISNULL(VPAGCOB,0) <> 0 OR ISNULL(VGASCOB,0) <> 0) GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB) I INNER JOIN CAR ON I.DOCCOB = CAR.DOCCAR AND I.TIPCOB = CAR.TIPCAR" _
                & "     AND I.CDCCOB = CAR.CDCCAR AND I.NRCCOB = CAR.NRCCAR" _
                & " /* EL CAMBIO DEL ESTADO LO PONGO AL FINAL */" _
                & " UPDATE CAR SET ESTCAR = SUBSTRING(INSERTED.OBSCOB,5,1), MODCAR = 'S'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND SUBSTRING(INSERTED.OBSCOB,1,4) = 'EST:' AND SUBSTRING(INSERTED.OBSCOB,5,3) <> '' " _
                & " "

            ' Code 77 rows carry CAR changes inside the COB row. A FEVCOB other than NULL or
            ' 01/01/1900 becomes FEVCAR. An OBSCOB starting 'FPA:' sets FPACAR from characters 5
            ' to 7, but only when those characters, trimmed and followed by '.0e0', still parse: '
            ' 12' passes as '12.0e0', while '1.5' fails as '1.5.0e0'. 'SGA:' and 'EST:' copy
            ' character 5 into SGACAR or ESTCAR, and nonzero V amounts are summed and added. The
            ' EST: update runs last, so it overrides any 31 or 33 state change made in the same
            ' statement.
            Sql(sSql, "", False, True)

            ' The update trigger built next rejects rows without a matching CAR, as the insert
            ' trigger does. It runs two cash-box checks, one on the old rows in DELETED and one on
            ' the new rows in INSERTED. Each uses the same-day and open/close tests without
            ' consulting FN_PAR('HUE'). Both checks are skipped whenever the UPDATE sets DOCCOB or
            ' CDCCOB, because UPDATE(column) is true for any column in the SET list, whether or
            ' not its value changed.
            sSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_COB_UPD' AND TYPE = 'TR') DROP TRIGGER TR_COB_UPD "
            Sql(sSql, "", False, True)

            ' TR_COB_UPD reverses the old row and then applies the new one, field by field. PAGCAR
            ' falls by the DELETED amount and rises by the INSERTED amount, so editing IMPCOB from
            ' 20 to 25 with OPECOB '00' nets +5. The same pairing covers IMPCAR for UN, GASCAR for
            ' 34 and 35, and the 77 V amounts. The new row's 34 or 35 update runs after the old
            ' row's, so the new OPECOB decides SGACAR. A row changed from code 00 to UN moves its
            ' amount from PAGCAR to IMPCAR.
            sSql = "CREATE TRIGGER TR_COB_UPD ON COB FOR UPDATE AS" _
                & "     SET NOCOUNT ON" _
                & " DECLARE @MENJALMERA CHAR(150)" _
                & " IF (SELECT COUNT(*) FROM INSERTED LEFT OUTER JOIN CAR ON " _
                & "     CAR.DOCCAR = INSERTED.DOCCOB AND CAR.TIPCAR = INSERTED.TIPCOB " _
                & "     AND CAR.CDCCAR = INSERTED.CDCCOB AND CAR.NRCCAR = INSERTED.NRCCOB" _
                & "     WHERE CAR.DOCCAR IS NULL) > 0 " _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede modificar un cobro de un recibo no existente. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & " END" _
                & " /* SI NO ES ADMIN Y ES UN TICKET O ALBARÁN DE CAJA ENTONCES VEAMOS QUE LA CAJA ESTÉ ABIERTA */" _
                & " IF NOT (UPDATE(DOCCOB) OR UPDATE(CDCCOB)) AND (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM DELETED WHERE ISNULL(CAJCOB,0) > 0 AND (DBO.FN_FECHA(DELETED.FECCOB) <> DBO.FN_FECHA(GETDATE()) " _
                & "     OR DBO.FN_ULT_APE(DELETED.CAJCOB,DBO.FN_FECHA(DELETED.FECCOB),ISNULL(DELETED.HORCOB,0)) <= DBO.FN_ULT_CIE(DELETED.CAJCOB,DBO.FN_FECHA(DELETED.FECCOB),ISNULL(DELETED.HORCOB,0))) ) > 0" _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. Caja no abierta. Operación no permitida. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & "     RETURN" _
                & " END" _
                & " /* SI NO ES ADMIN Y ES UN TICKET O ALBARÁN DE CAJA ENTONCES VEAMOS QUE LA CAJA ESTÉ ABIERTA */" _
                & " IF NOT (UPDATE(DOCCOB) OR UPDATE(CDCCOB)) AND (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM INSERTED WHERE ISNULL(CAJCOB,0) > 0 AND (DBO.FN_FECHA(INSERTED.FECCOB) <> DBO.FN_FECHA(GETDATE()) " _
                & "     OR DBO.FN_ULT_APE(INSERTED.CAJCOB,DBO.FN_FECHA(INSERTED.FECCOB),ISNULL(INSERTED.HORCOB,0)) <= DBO.FN_ULT_CIE(INSERTED.CAJCOB,DBO.FN_FECHA(INSERTED.FECCOB),ISNULL(INSERTED.HORCOB,0))) ) > 0" _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. Caja no abierta. Operación no permitida. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & "     RETURN" _
                & " END" _
                & " /* ACTUALIZACIÓN DEL PAGCAR */" _
                & " UPDATE CAR SET PAGCAR = PAGCAR - DELETED.IMPCOB, MODCAR = 'S'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR " _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') NOT IN ('UN','31','34','35') " _
                & " UPDATE CAR SET PAGCAR = PAGCAR + INSERTED.IMPCOB, MODCAR = 'S'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR " _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') NOT IN ('UN','31','34','35')" _
                & " UPDATE CAR SET IMPCAR = IMPCAR - DELETED.IMPCOB, MODCAR = 'S'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR " _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') = 'UN' " _
                & " UPDATE CAR SET IMPCAR = IMPCAR + INSERTED.IMPCOB, MODCAR = 'S'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = 'UN'" _
                & " UPDATE CAR SET VA0CAR = SUBSTRING(OBSCOB,17,3), VA1CAR = SUBSTRING(OBSCOB,21,1), VA2CAR = SUBSTRING(OBSCOB,23,7), VA3CAR = SUBSTRING(OBSCOB,31,2)" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE INSERTED.OBSCOB LIKE 'RECEPCION TALON%' AND ISNUMERIC(SUBSTRING(OBSCOB,23,7)) = 1 AND ISNUMERIC(SUBSTRING(OBSCOB,31,2)) = 1" _
                & " UPDATE CAR SET GASCAR = GASCAR - DELETED.IMPCOB, MODCAR = 'S', SGACAR = 'S'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR" _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') = '34'" _
                & " UPDATE CAR SET GASCAR = GASCAR - DELETED.IMPCOB, MODCAR = 'S', SGACAR = 'N'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR" _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') = '35'" _
                & " UPDATE CAR SET GASCAR = GASCAR + INSERTED.IMPCOB, MODCAR = 'S', SGACAR = 'S'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '34'" _
                & " UPDATE CAR SET GASCAR = GASCAR + INSERTED.IMPCOB, MODCAR = 'S', SGACAR = 'N'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '35'" _
                & " UPDATE CAR SET IMPCAR = IMPCAR + INSERTED.VIMPCOB, PAGCAR = PAGCAR + INSERTED.VPAGCOB, GASCAR = GASCAR + INSERTED.VGASCOB, MODCAR = 'S'" _
                & "     FROM INSERTED INNER JOIN CAR ON INSERTED.DOCCOB = CAR.DOCCAR AND INSERTED.TIPCOB = CAR.TIPCAR" _
                & "     AND INSERTED.CDCCOB = CAR.CDCCAR AND INSERTED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(INSERTED.OPECOB,'00') = '77' AND (ISNULL(INSERTED.VIMPCOB,0) <> 0 OR ISNULL(INSERTED.VPAGCOB,0) <> 0 OR ISNULL(INSERTED.VGASCOB,0) <> 0) " _
                & " UPDATE CAR SET IMPCAR = IMPCAR - DELETED.VIMPCOB, PAGCAR = PAGCAR - DELETED.VPAGCOB, GASCAR = GASCAR - DELETED.VGASCOB, MODCAR = 'S'" _
                & "     FROM DELETED INNER JOIN CAR ON DELETED.DOCCOB = CAR.DOCCAR AND DELETED.TIPCOB = CAR.TIPCAR" _
                & "     AND DELETED.CDCCOB = CAR.CDCCAR AND DELETED.NRCCOB = CAR.NRCCAR" _
                & "     WHERE ISNULL(DELETED.OPECOB,'00') = '77'  " _
                & "   AND (ISNULL(DELETED.VIMPCOB,0) <> 0 OR ISNULL(DELETED.VPAGCOB,0) <> 0 OR ISNULL(DELETED.VGASCOB,0) <> 0) "

            ' Unlike the insert trigger, TR_COB_UPD never writes ESTCAR, UFMCAR, BDECAR, FEVCAR or
            ' FPACAR. Changing a row's OPECOB to 31 or 33, its FECCOB, or its 77 text therefore
            ' leaves those CAR fields unchanged. The only text-based step it repeats is the VA0CAR
            ' to VA3CAR copy from a 'RECEPCION TALON' note.
            Sql(sSql, "", False, True)

            ' PAG

            sSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PAG_DEL' AND TYPE = 'TR') DROP TRIGGER TR_PAG_DEL "
            ' The PAG triggers follow the same pattern on CPR. They join DOCPAG, TIPPAG, CDPPAG
            ' and NRCPAG to DOCCPR, TIPCPR, CDPCPR and NRCCPR, and OPEPAG plays the role of
            ' OPECOB.
            Sql(sSql, "", False, True)

            ' TR_PAG_DEL has no checks, so every PAG delete is reversed. Codes other than UN, 31,
            ' 34 and 35 (NULL read as '00') lower PAGCPR, UN lowers IMPCPR, and 77 subtracts
            ' VIMPPAG, VPAGPAG and VGASPAG. Codes 34 and 35 change no CPR amount in this trigger.
            sSql = "CREATE TRIGGER TR_PAG_DEL ON PAG FOR DELETE AS" _
                & "     SET NOCOUNT ON" _
                & " DECLARE @MENJALMERA CHAR(150) " _
                & " /* ACTUALIZACIÓN DEL PAGCPR */" _
                & " UPDATE CPR SET PAGCPR = PAGCPR - DELETED.IMPPAG, MODCPR = 'S'" _
                & "     FROM DELETED INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR " _
                & "     AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(DELETED.OPEPAG,'00') NOT IN ('UN','31','34','35')" _
                & " UPDATE CPR SET IMPCPR = IMPCPR - DELETED.IMPPAG, MODCPR = 'S'" _
                & "     FROM DELETED INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR " _
                & "     AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(DELETED.OPEPAG,'00') = 'UN'" _
                & " UPDATE CPR SET IMPCPR = IMPCPR - DELETED.VIMPPAG, PAGCPR = PAGCPR - DELETED.VPAGPAG, GASCPR = GASCPR - DELETED.VGASPAG, MODCPR = 'S'" _
                & "     FROM DELETED INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR " _
                & "     AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(DELETED.OPEPAG,'00') = '77'  " _
                & "   AND (ISNULL(DELETED.VIMPPAG,0) <> 0 OR ISNULL(DELETED.VPAGPAG,0) <> 0 OR ISNULL(DELETED.VGASPAG,0) <> 0) "

            Sql(sSql, "", False, True)

            sSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PAG_INS' AND TYPE = 'TR') DROP TRIGGER TR_PAG_INS "
            Sql(sSql, "", False, True)

            ' TR_PAG_INS rejects an inserted row that has no matching CPR, except rows with OPEPAG
            ' '10', which may be inserted without one. A '10' row without a CPR simply matches
            ' nothing in the later joins. There is no cash-box or FN_ESADMIN check here. Amount
            ' updates join INSERTED row by row instead of summing per key. The 77 handling matches
            ' TR_COB_INS: FEVPAG, 'FPA:' with the same integer test, 'SGA:', the V amounts, and
            ' 'EST:' applied last.
            sSql = "CREATE TRIGGER TR_PAG_INS ON PAG FOR INSERT AS" _
                & "     SET NOCOUNT ON" _
                & " DECLARE @MENJALMERA CHAR(150)" _
                & " IF (SELECT COUNT(*) FROM INSERTED LEFT OUTER JOIN CPR ON " _
                & "     CPR.DOCCPR = INSERTED.DOCPAG AND CPR.TIPCPR = INSERTED.TIPPAG " _
                & "     AND CPR.CDPCPR = INSERTED.CDPPAG AND CPR.NRCCPR = INSERTED.NRCPAG" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') <> '10' AND CPR.DOCCPR IS NULL) > 0 " _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede insertar un pago de un recibo no existente. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & " END" _
                & " /* ACTUALIZACIÓN DEL PAGCPR */" _
                & " UPDATE CPR SET PAGCPR = PAGCPR + INSERTED.IMPPAG, MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR " _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') NOT IN ('UN','31','34','35')" _
                & " UPDATE CPR SET IMPCPR = IMPCPR + INSERTED.IMPPAG, MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR" _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') = 'UN' " _
                & " /* OPEPAG 77 MODIFICACIONES DE CPRTERA CON MOVIMIENTOS DE PAG */" _
                & " UPDATE CPR SET FEVCPR = INSERTED.FEVPAG, MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR" _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND ISNULL(FEVPAG,'01/01/1900') <> '01/01/1900' " _
                & " UPDATE CPR SET FPACPR = CAST(SUBSTRING(INSERTED.OBSPAG,5,3) AS INT), MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR" _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND SUBSTRING(INSERTED.OBSPAG,1,4) = 'FPA:' AND ISNUMERIC(SUBSTRING(INSERTED.OBSPAG,5,3)) = 1 AND ISNUMERIC(LTRIM(RTRIM(SUBSTRING(INSERTED.OBSPAG,5,3))) + '.0e0') = 1 " _
                & " UPDATE CPR SET SGACPR = SUBSTRING(INSERTED.OBSPAG,5,1), MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR" _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND SUBSTRING(INSERTED.OBSPAG,1,4) = 'SGA:' AND SUBSTRING(INSERTED.OBSPAG,5,3) <> '' " _
                & " UPDATE CPR SET IMPCPR = IMPCPR + INSERTED.VIMPPAG, PAGCPR = PAGCPR + INSERTED.VPAGPAG, GASCPR = GASCPR + INSERTED.VGASPAG, MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR" _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND (ISNULL(INSERTED.VIMPPAG,0) <> 0 OR ISNULL(INSERTED.VPAGPAG,0) <> 0 OR ISNULL(INSERTED.VGASPAG,0) <> 0) " _
                & " /* EL CAMBIO DEL ESTADO LO PONGO AL FINAL */" _
                & " UPDATE CPR SET ESTCPR = SUBSTRING(INSERTED.OBSPAG,5,1), MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR" _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND SUBSTRING(INSERTED.OBSPAG,1,4) = 'EST:' AND SUBSTRING(INSERTED.OBSPAG,5,3) <> '' " _
                & " "

            ' Beyond its check, TR_PAG_INS posts only PAGCPR, IMPCPR for UN, and the 77 changes.
            ' It has no counterpart of the overpayment, 31, 33, 34, 35, 'RECEPCION TALON' or
            ' UFMCAR steps in TR_COB_INS.
            Sql(sSql, "", False, True)

            sSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PAG_UPD' AND TYPE = 'TR') DROP TRIGGER TR_PAG_UPD "
            Sql(sSql, "", False, True)

            ' Both checks in TR_PAG_UPD apply only when FN_ESADMIN() returns 0, including the
            ' missing-CPR check that the COB update trigger applies to every user. The second
            ' check rejects any change to ESTCPAG by comparing old and new rows joined on DOCPAG,
            ' TIPPAG, CDPPAG and NRCPAG. A row whose key columns change finds no partner in that
            ' join and is not checked.
            sSql = "CREATE TRIGGER TR_PAG_UPD ON PAG FOR UPDATE AS" _
                & "     SET NOCOUNT ON" _
                & " DECLARE @MENJALMERA CHAR(150)" _
                & " IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM INSERTED LEFT OUTER JOIN CPR ON " _
                & "     CPR.DOCCPR = INSERTED.DOCPAG AND CPR.TIPCPR = INSERTED.TIPPAG " _
                & "     AND CPR.CDPCPR = INSERTED.CDPPAG AND CPR.NRCCPR = INSERTED.NRCPAG" _
                & "     WHERE CPR.DOCCPR IS NULL) > 0 " _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. No se puede modificar un pago de un recibo no existente. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & " END" _
                & " IF (SELECT DBO.FN_ESADMIN()) = 0 AND (SELECT COUNT(*) FROM INSERTED INNER JOIN DELETED ON " _
                & "     INSERTED.DOCPAG = DELETED.DOCPAG AND INSERTED.TIPPAG = DELETED.TIPPAG " _
                & "     AND INSERTED.CDPPAG = DELETED.CDPPAG AND INSERTED.NRCPAG = DELETED.NRCPAG" _
                & "     WHERE DELETED.ESTCPAG <> INSERTED.ESTCPAG ) > 0 " _
                & " BEGIN" _
                & "     SET @MENJALMERA = 'Jalmera: ### Aviso. No puede cambiar el estado del pago. ###'+CHAR(13)" _
                & "     RAISERROR (@MENJALMERA, 16, 1)" _
                & "     ROLLBACK TRANSACTION" _
                & "     RETURN" _
                & " END" _
                & " /* ACTUALIZACIÓN DEL PAGCPR */" _
                & " UPDATE CPR SET PAGCPR = PAGCPR - DELETED.IMPPAG, MODCPR = 'S'" _
                & "     FROM DELETED INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR" _
                & "     AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(DELETED.OPEPAG,'00') NOT IN ('UN','31','34','35') " _
                & " UPDATE CPR SET PAGCPR = PAGCPR + INSERTED.IMPPAG, MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR " _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') NOT IN ('UN','31','34','35')" _
                & " UPDATE CPR SET IMPCPR = IMPCPR - DELETED.IMPPAG, MODCPR = 'S'" _
                & "     FROM DELETED INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR " _
                & "     AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(DELETED.OPEPAG,'00') = 'UN' " _
                & " UPDATE CPR SET IMPCPR = IMPCPR + INSERTED.IMPPAG, MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR" _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') = 'UN'" _
                & " UPDATE CPR SET IMPCPR = IMPCPR + INSERTED.VIMPPAG, PAGCPR = PAGCPR + INSERTED.VPAGPAG, GASCPR = GASCPR + INSERTED.VGASPAG, MODCPR = 'S'" _
                & "     FROM INSERTED INNER JOIN CPR ON INSERTED.DOCPAG = CPR.DOCCPR AND INSERTED.TIPPAG = CPR.TIPCPR" _
                & "     AND INSERTED.CDPPAG = CPR.CDPCPR AND INSERTED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(INSERTED.OPEPAG,'00') = '77' AND (ISNULL(INSERTED.VIMPPAG,0) <> 0 OR ISNULL(INSERTED.VPAGPAG,0) <> 0 OR ISNULL(INSERTED.VGASPAG,0) <> 0) " _
                & " UPDATE CPR SET IMPCPR = IMPCPR - DELETED.VIMPPAG, PAGCPR = PAGCPR - DELETED.VPAGPAG, GASCPR = GASCPR - DELETED.VGASPAG, MODCPR = 'S'" _
                & "     FROM DELETED INNER JOIN CPR ON DELETED.DOCPAG = CPR.DOCCPR AND DELETED.TIPPAG = CPR.TIPCPR" _
                & "     AND DELETED.CDPPAG = CPR.CDPCPR AND DELETED.NRCPAG = CPR.NRCCPR" _
                & "     WHERE ISNULL(DELETED.OPEPAG,'00') = '77'" _
                & "  AND (ISNULL(DELETED.VIMPPAG,0) <> 0 OR ISNULL(DELETED.VPAGPAG,0) <> 0 OR ISNULL(DELETED.VGASPAG,0) <> 0) "

            ' Posting reverses DELETED and applies INSERTED as TR_COB_UPD does, covering PAGCPR,
            ' IMPCPR for UN, and the 77 V amounts. For example, editing IMPPAG from 50 to 45 with
            ' OPEPAG '00' lowers PAGCPR by 5.
            Sql(sSql, "", False, True)

        End If

        ' MiVersion is advanced in memory before the table write, so callers see the new number
        ' once this method returns.
        MiVersion = MiNewVersion

        Dim Sql440 As String = "UPDATE VERSION SET VER = '" & MiNewVersion & "'"
        ' Overwrites the 'X'-prefixed value written at the start, so the stored version now
        ' matches MiVersion.
        Sql(Sql440, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"

        ' Lets the completion text be painted before control returns to the caller.
        Application.DoEvents()

        ' Las ultimas modificaciones actualizan la Versión

        Return
    End Sub
End Class
