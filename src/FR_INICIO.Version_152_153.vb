' Upgrades the database schema by one version step. It derives the next version string from
' MiVersion and marks the VERSION table as in progress. It then runs a fixed sequence of ALTER and
' CREATE statements through Datos.Sql, and finally records the new version both in the VERSION
' table and in MiVersion. Progress goes to the Abriendo label and to Depura. The statements run
' one after another, and order matters where a later statement needs an earlier one, as the DORTM
' index needs its table.
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' MiVersion is both input and output: it is read to compute the next version and overwritten
    ''' at the end, so a second call would start from the new value.
    ''' </summary>
    Public Sub Version_152_153()
        Dim mv As String
        Dim NumVersion As Integer
        ' Only characters 3 to 5 of MiVersion are treated as the number, and characters 1 and 2
        ' are kept as the prefix on the next line. For example, "01152" gives Val("152") + 1 = 153
        ' and mv = "01" & "153" = "01153". If those characters are not numeric, Val returns 0,
        ' giving "001". From 999, Format yields "1000", which makes mv one character longer.
        NumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        mv = Mid$(MiVersion, 1, 2) & Format(NumVersion, "000")
        ' VER is set to the current version with an X in front before any schema change, and the
        ' plain new version is written only at the very end. If the method stops partway, the
        ' table still holds the X-marked value rather than either version.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & mv & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & mv & ". Espere..."
        ' The wait cursor and DoEvents let the form repaint the label before the long run of
        ' statements keeps the UI thread busy.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' When Iniciando7 is True, any runtime error from the statements below is skipped and
        ' execution continues with the next line. One failing ALTER or CREATE then does not stop
        ' the remaining ones or the final version update. When it is False, no handler is set here
        ' and an error leaves the method.
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim Sentencia As String

        ' Adds a 15-character text column ESCMODE to MODE.
        Sentencia = Arregla_Sql("ALTER TABLE MODE ADD ESCMODE CHAR(15)")
        Datos.Sql(Sentencia, "", False, True)
        ' Twenty integer columns, F01DDCTC to F20DDCTC, are added one statement at a time, and the
        ' same numbered set is added to DORTC below.
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F01DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F02DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F03DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F04DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F05DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F06DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F07DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F08DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F09DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F10DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F11DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F12DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F13DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F14DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F15DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F16DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F17DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F18DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F19DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DDCTC ADD F20DDCTC INT")
        Datos.Sql(Sentencia, "", False, True)

        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F01DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F02DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F03DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F04DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F05DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F06DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F07DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F08DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F09DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F10DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F11DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F12DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F13DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F14DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F15DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F16DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F17DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F18DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F19DORTC INT")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE DORTC ADD F20DORTC INT")
        Datos.Sql(Sentencia, "", False, True)

        ' Creates DORTM with a CHAR(3) column, two INT columns, a CHAR(15) column and a DECIMAL
        ' column.
        Sentencia = Arregla_Sql("CREATE TABLE DORTM ( SERDORTM CHAR(3),  NUMDORTM INT,  LINDORTM INT,  ARTDORTM CHAR(15),  CANDORTM DECIMAL)  ")
        Datos.Sql(Sentencia, "", False, True)
        ' The unique index makes SERDORTM, NUMDORTM and LINDORTM together identify one row, so a
        ' second row with the same three values is rejected. It must run after the CREATE TABLE
        ' above. Unlike the other statements, it is passed to Datos.Sql as written, without
        ' Arregla_Sql, and uses bracketed names.
        Sentencia = "CREATE UNIQUE INDEX [I_DORTM] ON [DORTM]([SERDORTM],[NUMDORTM],[LINDORTM])"
        Datos.Sql(Sentencia, "", False, True)

        ' Six CORTC columns are dropped before eighteen new ones are added: three CHAR(8) and DATE
        ' pairs in each of the CR/FR, CN/FN and PL/FL groups. This method copies no data from the
        ' dropped columns into the new ones.
        Sentencia = Arregla_Sql("ALTER TABLE CORTC DROP COLUMN CORCORTC")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC DROP COLUMN FCRCORTC")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC DROP COLUMN CONCORTC")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC DROP COLUMN FCNCORTC")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC DROP COLUMN PLACORTC")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC DROP COLUMN FPLCORTC")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD CR1CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FR1CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD CR2CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FR2CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD CR3CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FR3CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD CN1CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FN1CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD CN2CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FN2CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD CN3CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FN3CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD PL1CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FL1CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD PL2CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FL2CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD PL3CORTC CHAR(8)")
        Datos.Sql(Sentencia, "", False, True)
        Sentencia = Arregla_Sql("ALTER TABLE CORTC ADD FL3CORTC DATE")
        Datos.Sql(Sentencia, "", False, True)


        ' Adds the DATE column FECDORTE to DORTE, the last schema change of this step.
        Sentencia = Arregla_Sql("ALTER TABLE DORTE ADD FECDORTE DATE")
        Datos.Sql(Sentencia, "", False, True)
        ' MiVersion is updated in memory just before the table, so from here on the rest of the
        ' program sees the new version string.
        MiVersion = mv
        ' Replaces the X-marked value written at the start with the plain new version.
        Datos.Sql("UPDATE VERSION SET VER = '" & mv & "'", "", False, True)
        ' DoEvents lets the label repaint with the finished message before control returns to the
        ' caller.
        Abriendo.Text = "Nueva versión " & mv & " actualizada"
        Application.DoEvents()
    End Sub

End Class
