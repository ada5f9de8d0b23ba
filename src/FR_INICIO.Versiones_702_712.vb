' Upgrades the application database one version step at a time, and each Version_x_y sub performs
' a single step. Every step follows the same pattern. It derives the next version from MiVersion,
' writes an 'X'-prefixed marker to VERSION, runs its schema or data statements, then stores the
' new version in both VERSION and MiVersion. Because the target is computed from MiVersion rather
' than fixed, a step yields the version in its name only if MiVersion already holds the preceding
' one. SqlServer picks engine-specific statements, and Iniciando7 decides whether statement errors
' are skipped.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Management
Imports System.ServiceProcess
Imports [Select].Pdf
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves the version from 711 to 712 by adding "new value" columns to DASBOR and installing an
    ''' update trigger on DAS that fills them.
    ''' </summary>
    Sub Version_711_712()
        Dim NewVer As String, XVer As String, Numero As Integer
        ' Characters 3 to 5 of MiVersion hold the step number and the first two are kept as a
        ' prefix. For example, if characters 3–5 are "711", Numero is 712 and NewVer is the same
        ' two leading characters followed by "712".
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        ' While the step runs, VER holds 'X' plus the old version. If the step stops before the
        ' final update, that marked value remains instead of either plain version.
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' When Iniciando7 is set, any failing statement below is skipped and the step still
        ' records the new version. Otherwise the first error leaves the 'X' marker in place.
        If Iniciando7 Then On Error Resume Next

        Dim RTAD As DataSet, SQLD$
        SQLD = "SELECT COUNT(*) FROM DASBOR"
        RTAD = Datos.Sel(SQLD)
        ' A count above 100000 audit rows triggers a modal warning, and the upgrade waits until
        ' the user dismisses it.
        If RTAD.Tables(0).Rows(0)(0) > 100000 Then
            MsgBox(MiVersion & " ---> " & NewVer & " *** AVISO *** Esta actualización conlleva operaciones con gran volumen de datos " & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo." & vbCr & vbCr & "                 *** Pulse intro para continuar ***")
        End If
        ' Calls the SQL Server sp_bindefault procedure to bind the DEF_N default to CFP.SUSONCFP.
        ' This call is not guarded by the SqlServer flag.
        Datos.Sql("exec SP_BINDEFAULT DEF_N,'CFP.SUSONCFP'")

        ' These five columns must exist before the trigger is created, because its INSERT column
        ' list names them.
        Datos.Sql(Arregla_Sql("ALTER TABLE DASBOR ADD CUENDASBOR CHAR(10)"))
        Datos.Sql(Arregla_Sql("ALTER TABLE DASBOR ADD COANDASBOR CHAR(1)"))
        Datos.Sql(Arregla_Sql("ALTER TABLE DASBOR ADD IMPNDASBOR DECIMAL"))
        Datos.Sql(Arregla_Sql("ALTER TABLE DASBOR ADD FECNDASBOR DATE"))
        Datos.Sql(Arregla_Sql("ALTER TABLE DASBOR ADD FECTDASBOR DATE"))

        If SqlServer Then
            ' Removes audit rows whose recorded account, COA and amount still equal the current
            ' DAS line with the same TIP/ASI/LIN key.
            Datos.Sql("DELETE D FROM DASBOR D INNER JOIN DAS ON TIPDASBOR = TIPDAS AND ASIDASBOR = ASIDAS AND LINDASBOR = LINDAS WHERE CUEDASBOR = CUEDAS AND COADASBOR = COADAS AND IMPDASBOR = IMPDAS")
            Dim Tr$ = "TR_DAS_UPD"
            ' Dropping any existing trigger of this name lets the CREATE TRIGGER below succeed
            ' when the step is rerun.
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Tr & "' AND TYPE = 'TR') DROP TRIGGER " & Tr)

            ' The trigger logs to DASBOR the old values from DELETED, the new account, COA, amount
            ' and date from INSERTED, and CAS.FECTESCAS. It logs a row only when one of those four
            ' fields changed. The inner join to CAS skips lines without a matching CAS header.
            ' Changes to or from NULL fail the <> tests and are not logged. If any old or new row
            ' has CONDAS 98, the trigger stores in PAR 'ULTAPE' the year of the latest CONDAS 98
            ' date, or 2050 when none remain.
            Datos.Sql("CREATE TRIGGER " & Tr & " ON DAS FOR UPDATE AS " &
           "   DECLARE @ANOI INT " &
           "SET NOCOUNT ON " &
           " /* INSERTAR EN DASBOR LOS MODIFICADOS */ " &
           "INSERT INTO DASBOR " &
           " (FECBDASBOR, HORBDASBOR, USUBDASBOR, TIPDASBOR, ASIDASBOR, LINDASBOR, DIADASBOR, CUEDASBOR, NOMDASBOR, FECDASBOR, COADASBOR, CONDASBOR, AMPDASBOR, JUSDASBOR, IMPDASBOR, QUEDASBOR, IVADASBOR, PUNDASBOR, CUENDASBOR, COANDASBOR, IMPNDASBOR, FECNDASBOR, FECTDASBOR ) " &
           "SELECT DBO.FN_FECHA(GETDATE()), DBO.FN_HORA(), DBO.FN_USUARIO(), DELETED.TIPDAS, DELETED.ASIDAS, DELETED.LINDAS, DELETED.DIADAS, DELETED.CUEDAS, DELETED.NOMDAS, DELETED.FECDAS, DELETED.COADAS, DELETED.CONDAS, DELETED.AMPDAS, DELETED.JUSDAS, DELETED.IMPDAS, DELETED.QUEDAS, DELETED.IVADAS, DELETED.PUNDAS, INSERTED.CUEDAS, INSERTED.COADAS, INSERTED.IMPDAS, INSERTED.FECDAS, CAS.FECTESCAS FROM DELETED INNER JOIN INSERTED ON DELETED.TIPDAS = INSERTED.TIPDAS AND DELETED.ASIDAS = INSERTED.ASIDAS AND DELETED.LINDAS = INSERTED.LINDAS INNER JOIN CAS ON INSERTED.TIPDAS = CAS.TIPCAS AND INSERTED.ASIDAS = CAS.ASICAS " &
           "WHERE DELETED.CUEDAS <> INSERTED.CUEDAS OR DELETED.COADAS <> INSERTED.COADAS OR DELETED.IMPDAS <> INSERTED.IMPDAS OR DELETED.FECDAS <> INSERTED.FECDAS " &
           " IF (SELECT COUNT(*) FROM INSERTED WHERE CONDAS = 98 ) > 0 " &
           "BEGIN " &
           "   SELECT @ANOI = YEAR(ISNULL(MAX(FECDAS),'01-01-2050')) FROM DAS WHERE CONDAS = 98 " &
           "    UPDATE PAR SET VALPAR = @ANOI WHERE CODPAR = 'ULTAPE'" &
           " END " &
           " IF (SELECT COUNT(*) FROM DELETED WHERE CONDAS = 98 ) > 0 " &
           "BEGIN " &
           "   SELECT @ANOI = YEAR(ISNULL(MAX(FECDAS),'01-01-2050')) FROM DAS WHERE CONDAS = 98 " &
           "    UPDATE PAR SET VALPAR = @ANOI WHERE CODPAR = 'ULTAPE'" &
           " END " &
           " ")

        End If

        ' MiVersion is updated before the VERSION row so that the next step computes its target
        ' from this result.
        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 710 to 711 without any schema or data change.
    ''' </summary>
    Sub Version_710_711()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 709 to 710 by resizing three columns on the non-SQL Server engine and
    ''' resetting operation totals.
    ''' </summary>
    Sub Version_709_710()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' On SQL Server these column definitions are left unchanged.
        If Not SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE INM ALTER COLUMN GRUINM CHAR(2)"))
            Datos.Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN TTACLI INTEGER"))
            Datos.Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN BCECLI CHAR(30)"))
        End If

        ' Zeroes the twelve accumulator columns of every OPE row whose ESTOPE is not 'A'. Rows
        ' with a NULL ESTOPE fail the <> test and keep their values.
        Datos.Sql("UPDATE OPE SET IN1OPE = 0, IN2OPE = 0, IN3OPE = 0, IN4OPE = 0, PTSOPE = 0, IN6OPE = 0, IMP01OPE = 0, GAS01OPE = 0, IMP11OPE = 0, GAS11OPE = 0, IN5OPE = 0, IN7OPE = 0 WHERE ESTOPE <> 'A'")

        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 708 to 709 by adding four NOM amount columns and resetting the same
    ''' OPE totals as the 709-to-710 step.
    ''' </summary>
    Sub Version_708_709()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            ' On SQL Server, NOT NULL DEFAULT 0 gives existing NOM rows a value of 0. The other
            ' branch adds nullable columns, so existing rows hold NULL there.
            Datos.Sql(Arregla_Sql("ALTER TABLE NOM ADD IMP01NOM DECIMAL NOT NULL DEFAULT 0"))
            Datos.Sql(Arregla_Sql("ALTER TABLE NOM ADD GAS01NOM DECIMAL NOT NULL DEFAULT 0"))
            Datos.Sql(Arregla_Sql("ALTER TABLE NOM ADD IMP11NOM DECIMAL NOT NULL DEFAULT 0"))
            Datos.Sql(Arregla_Sql("ALTER TABLE NOM ADD GAS11NOM DECIMAL NOT NULL DEFAULT 0"))
        Else
            Datos.Sql(Arregla_Sql("ALTER TABLE NOM ADD IMP01NOM DECIMAL"))
            Datos.Sql(Arregla_Sql("ALTER TABLE NOM ADD GAS01NOM DECIMAL"))
            Datos.Sql(Arregla_Sql("ALTER TABLE NOM ADD IMP11NOM DECIMAL"))
            Datos.Sql(Arregla_Sql("ALTER TABLE NOM ADD GAS11NOM DECIMAL"))
        End If

        Datos.Sql("UPDATE OPE SET IN1OPE = 0, IN2OPE = 0, IN3OPE = 0, IN4OPE = 0, PTSOPE = 0, IN6OPE = 0, IMP01OPE = 0, GAS01OPE = 0, IMP11OPE = 0, GAS11OPE = 0, IN5OPE = 0, IN7OPE = 0 WHERE ESTOPE <> 'A'")

        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 707 to 708 by widening DESCFGTAR to 150 characters. Unlike most other
    ''' DDL here, this statement is sent without Arregla_Sql.
    ''' </summary>
    Sub Version_707_708()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql("ALTER TABLE CFGTAR ALTER COLUMN DESCFGTAR VARCHAR(150)")

        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 706 to 707 by adding a three-character code to SUB.
    ''' </summary>
    Sub Version_706_707()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql("ALTER TABLE SUB ADD COD3SUB CHAR(3)")
        If SqlServer Then
            ' Fills COD3SUB with the first three characters of CODSUB. This happens only on SQL
            ' Server, so on the other engine the new column stays empty.
            Datos.Sql("UPDATE SUB SET COD3SUB = SUBSTRING(CODSUB,1,3)")
        End If

        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 705 to 706 by indexing the status column of eight tables, on SQL
    ''' Server only.
    ''' </summary>
    Sub Version_705_706()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            ' CREATE INDEX fails if the index name already exists. With Iniciando7 set, that error
            ' is skipped and the remaining indexes are still created.
            Datos.Sql("CREATE INDEX [I_CRC_EST] ON [CRC]([ESTCRC])")
            Datos.Sql("CREATE INDEX [I_CPC_EST] ON [CPC]([ESTCPC])")
            Datos.Sql("CREATE INDEX [I_CAC_EST] ON [CAC]([ESTCAC])")
            Datos.Sql("CREATE INDEX [I_CFC_EST] ON [CFC]([ESTCFC])")

            Datos.Sql("CREATE INDEX [I_CRP_EST] ON [CRP]([ESTCRP])")
            Datos.Sql("CREATE INDEX [I_CPP_EST] ON [CPP]([ESTCPP])")
            Datos.Sql("CREATE INDEX [I_CAP_EST] ON [CAP]([ESTCAP])")
            Datos.Sql("CREATE INDEX [I_CFP_EST] ON [CFP]([ESTCFP])")
        End If

        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 704 to 705 by indexing the status columns of CAR and CPR, on SQL
    ''' Server only.
    ''' </summary>
    Sub Version_704_705()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            Datos.Sql("CREATE INDEX [I_CAR_EST] ON [CAR]([ESTCAR])")
            Datos.Sql("CREATE INDEX [I_CPR_EST] ON [CPR]([ESTCPR])")
        End If

        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 703 to 704 by adding a clustered primary key on HORARIO and removing
    ''' the FK_PRO_DIP foreign key, on SQL Server only.
    ''' </summary>
    Sub Version_703_704()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            Datos.Sql("ALTER TABLE [HORARIO] WITH NOCHECK ADD CONSTRAINT [I_HORARIO] PRIMARY KEY CLUSTERED ([HOEHORARIO]) ON [PRIMARY]")
        End If
        If SqlServer Then
            ' OBJECT_ID with type 'F' checks that the foreign key exists, so the drop runs only
            ' when there is a constraint to remove.
            Datos.Sql("IF OBJECT_ID('FK_PRO_DIP','F') IS NOT NULL ALTER TABLE PRO DROP CONSTRAINT FK_PRO_DIP ")
        End If
        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the version from 702 to 703 by adding the ARTFON1ETX column to ETX on every engine.
    ''' </summary>
    Sub Version_702_703()
        Dim NewVer As String, XVer As String, Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(Numero, "000")
        XVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(XVer)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Datos.Sql("ALTER TABLE ETX ADD ARTFON1ETX VARCHAR(50)")

        MiVersion = NewVer
        XVer = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(XVer)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

End Class
