' Schema upgrade steps, named 1151 through 1158, that each move the database forward one version
' by adding columns with ALTER TABLE. Every step follows the same sequence: derive the next
' version from MiVersion, stamp the VERSION table with the current version prefixed by X, show
' progress on the Abriendo label, run its ALTER statements through Arregla_Sql and Datos.Sql, then
' set MiVersion and write the new version without the X. The target is computed from MiVersion,
' not from the method name, so each step must be called while MiVersion holds its starting
' version. The MiVersion value a step leaves behind is the starting version for the next step. Two
' steps also call Version8.Views after their column changes.
Imports MailKit.Security
Imports Gma.QrCodeNet.Encoding
Imports SigPlusNET
Imports System.IO.Ports
Imports System.Drawing.Printing

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a single decimal column to POR. Like every step here, it computes its own target
    ''' version, marks the start, alters the schema and records the finish, so it can run alone once
    ''' MiVersion holds the starting version.
    ''' </summary>
    Public Sub Version_1157_1158()
        Dim OtraVersion As String
        Dim Numero As Integer, Sql As String

        ' Takes characters 3 to 6 of MiVersion as the numeric part and adds one, so 1157 in that
        ' position gives 1158. Val stops at the first non-numeric character, so an empty or
        ' non-numeric segment yields 0 and the result becomes 1.
        Numero = Math.Round(Val(Mid(MiVersion, 3, 4)) + 1)
        ' Rebuilds the version string from the first two characters plus the new number
        ' zero-padded to four digits, so 99 becomes 0099. This keeps the six-character layout
        ' while the number stays below 10000.
        OtraVersion = Mid(MiVersion, 1, 2) & Format(Numero, "0000")
        ' Writes the current version with an X in front before any schema change. If the step
        ' stops partway, the stored value stays X-prefixed, and so differs from any completed
        ' version, until the final UPDATE below replaces it.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & OtraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & OtraVersion & ". Espere..."
        ' Sets the wait cursor and pumps pending window messages so the progress text assigned
        ' above is painted before the ALTER statements run.
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents
        ' When Iniciando7 is set, any runtime error in the rest of this method is skipped and
        ' execution continues at the next statement, so a failing statement does not stop the
        ' version from advancing. When it is not set, an error raised here leaves the method
        ' before the version is stamped.
        If Iniciando7 Then On Error Resume Next

        ' Each schema statement goes through Arregla_Sql before Datos.Sql runs it, and the other
        ' three arguments are the same for every statement in this file.
        Sql = "ALTER TABLE POR ADD IMP3POR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' MiVersion changes only after all schema statements have run, so the next step reads this
        ' value as its starting version.
        MiVersion = OtraVersion
        ' Overwrites the X-prefixed marker with the plain new version, which closes the step.
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & OtraVersion & " actualizada" : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a one-character column to CLP, using the same start, alter and finish sequence as the
    ''' step above.
    ''' </summary>
    Public Sub Version_1156_1157()
        Dim OtraVersion As String
        Dim Numero As Integer, Sql As String

        Numero = Math.Round(Val(Mid(MiVersion, 3, 4)) + 1)
        OtraVersion = Mid(MiVersion, 1, 2) & Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & OtraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & OtraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents
        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE CLP ADD PRECLP CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = OtraVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & OtraVersion & " actualizada" : Application.DoEvents()
    End Sub

    Public Sub Version_1155_1156()
        Dim OtraVersion As String
        Dim Numero As Integer, Sql As String

        Numero = Math.Round(Val(Mid(MiVersion, 3, 4)) + 1)
        OtraVersion = Mid(MiVersion, 1, 2) & Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & OtraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & OtraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents
        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE DCO ADD POREJEDCO DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD IMP2POR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' Every LTR column name is LTR, then the group digit, then D, H or I, then POR. Adding a
        ' group means repeating the three statements with the next digit.
        Sql = "ALTER TABLE POR ADD LTR1DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR1HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR1IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE POR ADD LTR2DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR2HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR2IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE POR ADD LTR3DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR3HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR3IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE POR ADD LTR4DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR4HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR4IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE POR ADD LTR5DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR5HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR5IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE POR ADD LTR6DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR6HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR6IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE POR ADD LTR7DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR7HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR7IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE POR ADD LTR8DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR8HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR8IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE POR ADD LTR9DPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR9HPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE POR ADD LTR9IPOR DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = OtraVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & OtraVersion & " actualizada" : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a one-character column to DIP and another to COND, then calls Version8.Views before
    ''' stamping the new version.
    ''' </summary>
    Public Sub Version_1154_1155()
        Dim OtraVersion As String
        Dim Numero As Integer, Sql As String

        Numero = Math.Round(Val(Mid(MiVersion, 3, 4)) + 1)
        OtraVersion = Mid(MiVersion, 1, 2) & Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & OtraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & OtraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents
        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE DIP ADD ESTDIP CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE COND ADD ESTCOND CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' Runs after both ALTER statements and before the version is stamped. If it raises an
        ' error while Iniciando7 is not set, the stored version keeps its X prefix.
        Version8.Views()
        MiVersion = OtraVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & OtraVersion & " actualizada" : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a 100-character text column to USU.
    ''' </summary>
    Public Sub Version_1153_1154()
        Dim OtraVersion As String
        Dim Numero As Integer, Sql As String

        Numero = Math.Round(Val(Mid(MiVersion, 3, 4)) + 1)
        OtraVersion = Mid(MiVersion, 1, 2) & Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & OtraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & OtraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents
        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE USU ADD ULTUSU VARCHAR(100)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = OtraVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & OtraVersion & " actualizada" : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds three DECIMAL(19,6) columns to each of nine tables and a one-character column to each
    ''' of eight further tables. It also adds one column to ART, but only under a condition.
    ''' </summary>
    Public Sub Version_1152_1153()
        Dim OtraVersion As String
        Dim Numero As Integer, Sql As String

        Numero = Math.Round(Val(Mid(MiVersion, 3, 4)) + 1)
        OtraVersion = Mid(MiVersion, 1, 2) & Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & OtraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & OtraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents
        If Iniciando7 Then On Error Resume Next

        ' Each column name is IV5, RQ5 or BA5 followed by the table name, e.g. IV5CRC on CRC. The
        ' same triple repeats for CPC, CAC, CFC, CRP, CPP, CAP, CFP and FAUCDC.
        Sql = "ALTER TABLE CRC ADD IV5CRC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CRC ADD RQ5CRC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CRC ADD BA5CRC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CPC ADD IV5CPC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CPC ADD RQ5CPC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CPC ADD BA5CPC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CAC ADD IV5CAC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CAC ADD RQ5CAC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CAC ADD BA5CAC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CFC ADD IV5CFC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CFC ADD RQ5CFC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CFC ADD BA5CFC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CRP ADD IV5CRP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CRP ADD RQ5CRP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CRP ADD BA5CRP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CPP ADD IV5CPP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CPP ADD RQ5CPP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CPP ADD BA5CPP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CAP ADD IV5CAP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CAP ADD RQ5CAP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CAP ADD BA5CAP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CFP ADD IV5CFP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CFP ADD RQ5CFP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CFP ADD BA5CFP DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE FAUCDC ADD IV5FAUCDC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE FAUCDC ADD RQ5FAUCDC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE FAUCDC ADD BA5FAUCDC DECIMAL(19,6)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' Same naming pattern with the prefix IVA and a single-character type, from IVADRC on DRC
        ' through IVADFP on DFP.
        Sql = "ALTER TABLE DRC ADD IVADRC CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DPC ADD IVADPC CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DAC ADD IVADAC CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DFC ADD IVADFC CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DRP ADD IVADRP CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DPP ADD IVADPP CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DAP ADD IVADAP CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DFP ADD IVADFP CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' IVACOMART is added only when Se_Sustituye_Tabla returns False for ART. Otherwise this
        ' step leaves ART unchanged and still advances the version.
        If Not Se_Sustituye_Tabla("ART") Then
            Sql = "ALTER TABLE ART ADD IVACOMART CHAR(1)"
            Datos.Sql(Arregla_Sql(Sql), "", False, True)
        End If

        MiVersion = OtraVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & OtraVersion & " actualizada" : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds two integer columns to CAC, then calls Version8.Views, in the same order as the step
    ''' that starts from 1154.
    ''' </summary>
    Public Sub Version_1151_1152()
        Dim OtraVersion As String
        Dim Numero As Integer, Sql As String

        Numero = Math.Round(Val(Mid(MiVersion, 3, 4)) + 1)
        OtraVersion = Mid(MiVersion, 1, 2) & Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & OtraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & OtraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents
        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE CAC ADD CARNCAC INTEGER"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CAC ADD CAROCAC INTEGER"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' As in the DIP and COND step, this call comes before the version stamp. Unless errors are
        ' being skipped, it must finish before MiVersion advances.
        Version8.Views()
        MiVersion = OtraVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & OtraVersion & " actualizada" : Application.DoEvents()
    End Sub

End Class
