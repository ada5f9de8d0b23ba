' Schema migration steps for the database. Each step advances the stored version by one and
' applies the column or table changes tied to that step. Every Version_ method follows the same
' path: derive the next version string from Comun_Publico.MiVersion, overwrite the VERSION table
' with an X-prefixed copy of the current version, show progress on Abriendo and log it through
' Depura, run its ALTER or CREATE statements, then store the new version in MiVersion and in
' VERSION. The steps build on each other, so they need to run in ascending order: the CFGART
' columns added in later steps need the table that Version_786_787 creates, and Version_794_795
' replaces the column that Version_793_794 added. SqlServer selects between SQL Server specific
' statements and the alternative syntax.
Imports System
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Gma.QrCodeNet.Encoding
Imports System.Drawing.Imaging
Imports Microsoft.PointOfService
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports System.Security.Cryptography
Imports System.Drawing.Printing
Imports SigPlusNET
Imports System.Management
Imports System.Net.Http

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

#End Region

    ''' <summary>
    ''' Replaces the integer COSKMVEI column on VEI with a DECIMAL one and adds TRACHO to CHO.
    ''' </summary>
    Sub Version_794_795()
        Dim SQL As String
        Dim Txt As String
        Dim Dat As DataSet
        Dim Nuevaver As String
        Dim Numero As Integer
        ' Characters 3 to 5 of the current version are read as a number and incremented, and
        ' characters 1 and 2 are kept as a prefix. For a current value of 01794 this gives Numero
        ' 795 and Nuevaver 01795. Format with 000 pads short numbers, so 9 becomes 009. Val turns
        ' a non-numeric middle into 0, which gives a target ending in 001.
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        ' Before any schema change, the VERSION row is overwritten with X followed by the old
        ' version, for example X01794. It only gets a clean version string again at the end, so a
        ' step that stops partway leaves the X marker in place.
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the progress label and the wait cursor before the
        ' blocking SQL statements run.
        System.Windows.Forms.Application.DoEvents()

        ' From here on, any runtime error skips to the next statement. A failing ALTER, such as
        ' one adding a column that already exists, therefore does not stop the step, and the
        ' version is still advanced.
        On Error Resume Next

        If SqlServer Then
            ' On SQL Server a column bound to a default constraint cannot be dropped. The step
            ' therefore first looks up, in SYSOBJECTS, a constraint on VEI whose name contains
            ' COSK, such as the default created along with the column in Version_793_794.
            SQL = "SELECT NAME FROM SYSOBJECTS WHERE PARENT_OBJ = OBJECT_ID('VEI') AND NAME LIKE '%COSK%'"
            Dat = Datos.Sel(SQL, , , False)
            If Dat.Tables(0).Rows.Count > 0 Then
                ' Only the first matching constraint name is dropped. With no match, the drop is
                ' skipped and the column drop below runs as is.
                SQL = "ALTER TABLE VEI DROP CONSTRAINT " & Dat.Tables(0).Rows(0).Item(0)
                Datos.Sql(SQL)
            End If
        End If
        ' The INT column added in Version_793_794 is dropped and re-added as DECIMAL, so the
        ' values it held are not carried over. On SQL Server existing rows get 0 from the default;
        ' on the other branch the new column holds NULL.
        SQL = Comun_Publico.Arregla_Sql("ALTER TABLE VEI DROP COLUMN COSKMVEI")
        Datos.Sql(SQL, , False)

        If SqlServer Then
            SQL = Comun_Publico.Arregla_Sql("ALTER TABLE VEI ADD COSKMVEI DECIMAL NOT NULL DEFAULT 0")
            Datos.Sql(SQL)
        Else
            SQL = Comun_Publico.Arregla_Sql("ALTER TABLE VEI ADD COSKMVEI DECIMAL")
            Datos.Sql(SQL, , False)
        End If

        ' TRACHO is added to CHO in the same step, independently of the VEI change.
        Txt = "ALTER TABLE CHO ADD TRACHO MEMO"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL)

        ' Each step computes its target from Comun_Publico.MiVersion. The next step in the chain
        ' only moves on from Nuevaver if that value reflects this assignment.
        MiVersion = Nuevaver

        ' The unmarked new version is written last, so VERSION only shows Nuevaver after every
        ' statement above has been attempted.
        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL, , False)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds COSKMVEI to VEI as an integer column. Version_794_795 later drops it and recreates it
    ''' as DECIMAL.
    ''' </summary>
    Sub Version_793_794()
        Dim SQL As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next

        If SqlServer Then
            ' On SQL Server the column is NOT NULL with DEFAULT 0, so existing rows are filled
            ' with 0. The other branch adds a nullable column instead. The SQL Server default is
            ' the constraint that Version_794_795 has to drop before removing the column.
            SQL = Comun_Publico.Arregla_Sql("ALTER TABLE VEI ADD COSKMVEI INT NOT NULL DEFAULT 0")
            Datos.Sql(SQL)
        Else
            SQL = Comun_Publico.Arregla_Sql("ALTER TABLE VEI ADD COSKMVEI INT")
            Datos.Sql(SQL, , False)
        End If
        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds three columns to CHO: one MEMO column and two single-character columns. Because of On
    ''' Error Resume Next, each ALTER is attempted even if an earlier one fails.
    ''' </summary>
    Sub Version_792_793()
        Dim SQL As String
        Dim Txt As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next

        ' Every ALTER text is passed through Comun_Publico.Arregla_Sql before execution. The
        ' VERSION updates are not; they are sent unchanged.
        Txt = "ALTER TABLE CHO ADD OBSCHO MEMO"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL)

        Txt = "ALTER TABLE CHO ADD TRASNCHO CHAR(1)"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL, , False)

        Txt = "ALTER TABLE CHO ADD ORTSNCHO CHAR(1)"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL)

        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL, , False)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds CO1CFGART and CO2CFGART to CFGART, so the table must already exist from
    ''' Version_786_787.
    ''' </summary>
    Sub Version_791_792()
        Dim SQL As String
        Dim Txt As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next

        Txt = "ALTER TABLE CFGART ADD CO1CFGART MEMO"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL)

        Txt = "ALTER TABLE CFGART ADD CO2CFGART MEMO"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL, , False)

        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds TARCPC and TOTAJUCPC to CPC, matching the TARCRC and TOTAJUCRC columns that
    ''' Version_786_787 gave CRC.
    ''' </summary>
    Sub Version_790_791()
        Dim SQL As String
        Dim Txt As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next

        Txt = "ALTER TABLE CPC ADD TARCPC CHAR(1)"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL)

        Txt = "ALTER TABLE CPC ADD TOTAJUCPC DECIMAL"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL, , False)

        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds OBSCRC to CRC and three DECIMAL columns to DPC. All four ALTERs run regardless of
    ''' individual failures because of On Error Resume Next.
    ''' </summary>
    Sub Version_789_790()
        Dim SQL As String
        Dim Txt As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next

        Txt = "ALTER TABLE CRC ADD OBSCRC MEMO"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL)

        Txt = "ALTER TABLE DPC ADD PVPDPC DECIMAL"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL, , False)

        Txt = "ALTER TABLE DPC ADD HORDPC DECIMAL"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL)

        Txt = "ALTER TABLE DPC ADD PVPHORDPC DECIMAL"
        SQL = Comun_Publico.Arregla_Sql(Txt)
        Datos.Sql(SQL, , False)


        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Changes no schema: it only marks, logs and advances the version, so a database at the old
    ''' version still passes through this number on its way to later steps.
    ''' </summary>
    Sub Version_788_789()
        Dim SQL As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next

        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL, , False)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds COL1CFGART and COL2CFGART to CFGART, the table created by Version_786_787.
    ''' </summary>
    Sub Version_787_788()
        Dim SQL As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' This step has no On Error Resume Next. If an error is raised out of Datos.Sql here, the
        ' method ends before the VERSION row is rewritten, and the X marker stays in place.
        SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CFGART ADD COL1CFGART MEMO")
        Datos.Sql(SQL, , False)

        SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CFGART ADD COL2CFGART MEMO")
        Datos.Sql(SQL, , False)

        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL, , False)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates CFGART with CODCFGART as its key column, then adds a column to CHO and two columns
    ''' to CRC.
    ''' </summary>
    Sub Version_786_787()
        Dim SQL As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' CREATE TABLE is not covered by On Error Resume Next. If it raises an error, none of the
        ' key, CHO or CRC changes below run, and VERSION keeps the X marker.
        SQL = Comun_Publico.Arregla_Sql("CREATE TABLE CFGART ( CODCFGART VARCHAR(10) NOT NULL , " &
                                  " DESCFGART VARCHAR(65) NOT NULL , " &
                                  " PROCFGART INTEGER , " &
                                  " RAICFGART VARCHAR(15) , " &
                                  " UBICFGART VARCHAR(200) , " &
                                  " ACDCFGART CHAR(1) , " &
                                  " NUECFGART CHAR(1) , " &
                                  " PVPCFGART CHAR(1) , " &
                                  " HOJCFGART VARCHAR(50) ) ")
        Datos.Sql(SQL, , False)

        ' Uniqueness of CODCFGART is enforced per backend: a clustered primary key named I_CFGART
        ' on SQL Server, and a unique index with the same name otherwise. These bracketed
        ' statements bypass Arregla_Sql.
        If SqlServer Then
            SQL = "ALTER TABLE [CFGART] WITH NOCHECK ADD CONSTRAINT [I_CFGART] PRIMARY KEY CLUSTERED ([CODCFGART]) ON [PRIMARY]"
            Datos.Sql(SQL, , False)

        Else
            SQL = "CREATE UNIQUE INDEX [I_CFGART] ON [CFGART]([CODCFGART])"
            Datos.Sql(SQL, , False)

        End If

        SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CHO ADD DAT1CHO VARCHAR(100)")
        Datos.Sql(SQL, , False)

        SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CRC ADD TARCRC CHAR(1)")
        Datos.Sql(SQL, , False)


        SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CRC ADD TOTAJUCRC DECIMAL")
        Datos.Sql(SQL, , False)

        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL, , False)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds BCOCAJM to CAJM and fills it, then adds ISNCHO, an image column and FICBOLCHO to CHO.
    ''' </summary>
    Sub Version_785_786()
        Dim SQL As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CAJM ADD BCOCAJM VARCHAR(12)")
        Datos.Sql(SQL, , False)

        ' This update has to follow the ALTER above. It has no WHERE clause, so it sets BCOCAJM to
        ' C on every existing CAJM row.
        SQL = "UPDATE CAJM SET BCOCAJM = 'C'"
        Datos.Sql(SQL)

        ' Both branches add ISNCHO in the same way. They differ only in the binary type for
        ' IMACHO: IMAGE on SQL Server and OLEOBJECT otherwise.
        If SqlServer Then
            SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CHO ADD ISNCHO CHAR(1)")
            Datos.Sql(SQL, , False)
            SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CHO ADD IMACHO IMAGE")
            Datos.Sql(SQL)
        Else
            SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CHO ADD ISNCHO CHAR(1)")
            Datos.Sql(SQL, , False)
            SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CHO ADD IMACHO OLEOBJECT")
            Datos.Sql(SQL)
        End If

        ' FICBOLCHO is added after the branch, so it is created on either backend, and it runs
        ' even if the image column failed only when Datos.Sql does not raise.
        SQL = Comun_Publico.Arregla_Sql("ALTER TABLE CHO ADD FICBOLCHO VARCHAR(50)")
        Datos.Sql(SQL, , False)

        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL, , False)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Like Version_783_784, this step carries no schema change and only advances the version. On
    ''' Error Resume Next covers only the final VERSION update.
    ''' </summary>
    Sub Version_784_785()
        Dim SQL As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next


        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL, , False)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Has no schema change: it only writes the X marker, shows progress and writes the incremented
    ''' version, which lets the chain reach the steps above it.
    ''' </summary>
    Sub Version_783_784()
        Dim SQL As String
        Dim Nuevaver As String
        Dim Numero As Integer
        Numero = Val(Mid(Comun_Publico.MiVersion, 3, 3)) + 1
        Nuevaver = Mid(Comun_Publico.MiVersion, 1, 2) & Format(Numero, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & Comun_Publico.MiVersion & "'"
        Datos.Sql(SQL)
        Depura("Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & Comun_Publico.MiVersion & " a " & Nuevaver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        On Error Resume Next


        MiVersion = Nuevaver

        SQL = "UPDATE VERSION SET VER = '" & Nuevaver & "'"
        Datos.Sql(SQL, , False)

        Abriendo.Text = "Nueva versión " & Nuevaver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
