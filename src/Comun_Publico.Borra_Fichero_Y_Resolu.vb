' Provides bulk deletion and bulk reset-to-pending of rows in header tables, plus screen scaling
' helpers for sizing controls. Borra_Fichero and Poner_pendiente build a WHERE clause from a date
' range, an optional type, status and extra conditions, with each column name formed as a prefix
' plus the table name. They count the matching rows, ask the user to confirm, and only then run
' their changes, handling detail rows before their headers where a detail table exists.
' Mi_Resolucion derives scale factors from the primary monitor against a 1024x768 base, and Resolu
' and Resolu_V10 apply such factors to a size given as text.
Option Strict Off
Option Explicit On

Partial Module Comun_Publico

    ''' <summary>
    ''' Picks a strategy by table code: COB/PAG filter on date and type, CAR/CPR also on status, CAS
    ''' also removes DAS lines of the same date and type, and any other code is treated as a header
    ''' with a detail table resolved through Set_Fic_Det. Nothing runs when the count is zero or the
    ''' user does not answer Yes.
    ''' </summary>
    Public Sub Borra_Fichero(ByVal FicCAB As String, ByVal FecIni As String, ByVal FecFin As String, ByVal Tipo As String, ByVal Estado As String, ByVal Condiciones As String)
        Dim SQL As String
        Dim SQL1 As String
        Dim Where_Tip As String
        Dim Where As String
        Dim FicDET As String
        Dim NomIva As String
        Dim RDS As DataSet
        Dim Eor As String
        Dim Prefi As String
        '
        Select Case FicCAB
            Case "COB", "PAG"
                Where_Tip = ""
                SQL1 = ""
                Where = " FROM " & FicCAB
                Where = Where & " WHERE " & Quita_and(Construct(FecIni & ":" & FecFin, "FEC" & FicCAB, "F", False))
                ' Single quotes are doubled so the type stays inside its literal; for FicCAB "COB"
                ' and Tipo "A'B" this adds " AND TIPCOB = 'A''B'".
                If Not Nada(Tipo, False) Then Where_Tip = " AND TIP" & FicCAB & " = '" & Replace(Tipo, "'", "''") & "'"
                Where = Where + Where_Tip
                RDS = Datos.Sel("SELECT COUNT(*) " & Where, "", "", False, False, "", "", False)
                If RDS.Tables(0).Rows(0).Item(0) <> 0 Then
                    ' DefaultButton2 makes No the default, and any answer other than Yes leaves
                    ' before deleting.
                    If MsgBoxResult.Yes <> MsgBox("¿Desea borrar " & RDS.Tables(0).Rows(0).Item(0) & " registros del fichero " & FicCAB & "?", CInt(MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)) Then Exit Sub
                    SQL = "DELETE" & Where
                    Datos.Sql(SQL, "", False, True)
                End If
                '
            Case "CAR", "CPR"
                Where_Tip = ""
                SQL1 = ""
                Where = " FROM " & FicCAB
                Where = Where & " WHERE " & Quita_and(Construct(FecIni & ":" & FecFin, "FEC" & FicCAB, "F", False))
                If Not Nada(Tipo, False) Then Where_Tip = Where_Tip & " AND TIP" & FicCAB & " = '" & Replace(Tipo, "'", "''") & "'"
                If Not Nada(Estado, False) Then Where_Tip = Where_Tip & " AND EST" & FicCAB & " = '" & Replace(Estado, "'", "''") & "'"
                Where = Where + Where_Tip
                RDS = Datos.Sel("SELECT COUNT(*) " & Where, "", "", False, False, "", "", False)
                If RDS.Tables(0).Rows(0).Item(0) <> 0 Then
                    If MsgBoxResult.Yes <> MsgBox("¿Desea borrar " & RDS.Tables(0).Rows(0).Item(0) & " registros del fichero " & FicCAB & "?", CInt(MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)) Then Exit Sub
                    SQL = "DELETE" & Where
                    Datos.Sql(SQL, "", False, True)
                End If
                '
            Case "CAS"
                Where_Tip = ""
                SQL1 = ""
                Where = " FROM CAS WHERE " & Quita_and(Construct(FecIni & ":" & FecFin, "FECCAS", "F", False))
                If Not Nada(Tipo, False) Then
                    Where_Tip = " AND TIPCAS = '" & Replace(Tipo, "'", "''") & "'"
                    SQL1 = " AND TIPDAS = '" & Replace(Tipo, "'", "''") & "'"
                End If
                Where = Where + Where_Tip
                RDS = Datos.Sel("SELECT COUNT(*) " & Where, "", "", False, False, "", "", False)
                If RDS.Tables(0).Rows(0).Item(0) <> 0 Then
                    If MsgBoxResult.Yes <> MsgBox("¿Desea borrar " & RDS.Tables(0).Rows(0).Item(0) & " asientos?", CInt(MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)) Then Exit Sub
                    ' DAS lines are filtered by their own date column FECDAS and by TIPDAS, not
                    ' joined to CAS, so they match on date and type alone.
                    FicDET = " FROM DAS WHERE " & Quita_and(Construct(FecIni & ":" & FecFin, "FECDAS", "F", False))
                    FicDET = FicDET & SQL1
                    SQL = "DELETE " & FicDET
                    Datos.Sql(SQL, "", False, True)
                    SQL = "DELETE" & Where
                    Datos.Sql(SQL, "", False, True)
                End If
                '
                'Si no tiene fichero de detalle
            Case Else
                ' Eor decides the prefix of the detail column that holds the header number: CDC
                ' when Eor is "E", CDP otherwise, so a detail table X joins through CDCX or CDPX.
                Eor = Set_Eor(FicCAB)
                FicDET = Set_Fic_Det(FicCAB, Eor)
                NomIva = Nom_Fic(FicCAB, Eor, True, "")
                '
                If Eor = "E" Then
                    Prefi = "CDC"
                Else
                    Prefi = "CDP"
                End If

                Where_Tip = ""
                Dim Where_TipDet As String = ""
                Where = " FROM " & FicCAB
                Where = Where & " WHERE " & Quita_and(Construct(FecIni & ":" & FecFin, "FEC" & FicCAB, "F", False))
                If Not Nada(Tipo, False) Then
                    Where_Tip = Where_Tip & " AND TIP" & FicCAB & " = '" & Replace(Tipo, "'", "''") & "'"
                    ' The type is also applied to the detail table's own TIP column, filtering
                    ' both sides of the join.
                    Where_TipDet = Where_TipDet & " AND TIP" & FicDET & " = '" & Replace(Tipo, "'", "''") & "'"
                End If
                If Not Nada(Estado, False) Then Where_Tip = Where_Tip & " AND EST" & FicCAB & " = '" & Replace(Estado, "'", "''") & "'"
                If Not Nada(Condiciones, False) Then
                    ' Condiciones is appended verbatim with no connector, so it must bring its own
                    ' leading AND; Poner_pendiente instead inserts " and " itself.
                    Where_Tip = Where_Tip & Condiciones
                End If
                Where = Where + Where_Tip
                RDS = Datos.Sel("SELECT COUNT(*) " & Where, "", "", False, False, "", "", False)
                If RDS.Tables(0).Rows(0).Item(0) <> 0 Then
                    If MsgBoxResult.Yes <> MsgBox("¿Desea borrar " & RDS.Tables(0).Rows(0).Item(0) & " " & NomIva & "?", CInt(MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)) Then Exit Sub
                    ' The detail delete joins each line to its header on DOC, TIP and number and
                    ' repeats the header date, type, status and conditions filter, so only lines
                    ' of the headers about to go are removed. It has to run before the header
                    ' delete below, since after that the join finds nothing.
                    FicDET = "DELETE  D FROM " & FicDET & " D INNER JOIN " & FicCAB & " ON DOC" & FicCAB & " = DOC" & FicDET & " AND TIP" & FicCAB & " = TIP" & FicDET & " AND NUM" & FicCAB & " = " & Prefi & FicDET & " WHERE " & Quita_and(Where_TipDet & Construct(FecIni & ":" & FecFin, "FEC" & FicCAB, "F", False) & Where_Tip)
                    SQL = FicDET
                    Datos.Sql(SQL, "", False, True)
                    SQL = "DELETE" & Where
                    Datos.Sql(SQL, "", False, True)
                End If
                '
        End Select

    End Sub

    ''' <summary>
    ''' Sets matching headers to status P and the CA1 column of their detail lines to 0, after the
    ''' same count and confirmation as Borra_Fichero; the detail table and the CDC/CDP prefix are
    ''' chosen as in its last case.
    ''' </summary>
    Public Sub Poner_pendiente(ByVal FicCAB As String, ByVal FecIni As String, ByVal FecFin As String, ByVal Tipo As String, ByVal NuevoEstado As String, ByVal Condiciones As String)
        Dim SQL As String
        Dim Where As String
        Dim FicDET As String
        Dim RDS As DataSet
        Dim Eor As String
        Dim Prefi As String
        Dim NomIva As String
        '
        Eor = Set_Eor(FicCAB)
        FicDET = Set_Fic_Det(FicCAB, Eor)
        NomIva = Nom_Fic(FicCAB, Eor, True, "")
        '
        If Eor = "E" Then
            Prefi = "CDC"
        Else
            Prefi = "CDP"
        End If
        '
        Dim Where_Tip As String = ""
        Dim Where_TipDet As String = ""
        Where = " WHERE " & Quita_and(Construct(FecIni & ":" & FecFin, "FEC" & FicCAB, "F", False))
        If Not Nada(Tipo, False) Then
            Where_Tip = Where_Tip & " AND TIP" & FicCAB & " = '" & Replace(Tipo, "'", "''") & "'"
            Where_TipDet = Where_TipDet & " AND TIP" & FicDET & " = '" & Replace(Tipo, "'", "''") & "'"
        Else
            ' With no type, an always-true term keeps both fragments non-empty.
            Where_Tip = Where_Tip & " AND 1=1 "
            Where_TipDet = Where_TipDet & " AND 1=1 "
        End If

        If Not Nada(Condiciones, False) Then
            ' Callers can write conditions with double quotes and the placeholder XXX; with FicCAB
            ' "FAC", ESTXXX = "F" becomes ESTFAC = 'F'.
            Condiciones = Replace(Condiciones, """", "'") ' Pongo comillas simples '
            Condiciones = Replace(Condiciones, "XXX", FicCAB) ' El estado depende del fichero
            Where_Tip = Where_Tip & " and " & Condiciones
        End If
        '
        Where = Where + Where_Tip
        RDS = Datos.Sel("SELECT COUNT(*) FROM " & FicCAB & Where, "", "", False, False, "", "", False)
        If RDS.Tables(0).Rows(0).Item(0) <> 0 Then
            If MsgBoxResult.Yes <> MsgBox("¿Desea poner como pendientes " & RDS.Tables(0).Rows(0).Item(0) & " " & NomIva & "?", CInt(MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)) Then Exit Sub
            ' The header date, type and conditions filter is repeated through the join, so only
            ' the lines of the documents about to be updated get CA1 set to 0. The headers go to P
            ' after it, so that a condition on their status still matches them here.
            SQL = "UPDATE " & FicDET & " SET CA1" & FicDET & " = 0 " & " FROM " & FicCAB & " INNER JOIN " & FicDET & " ON DOC" & FicCAB & " = DOC" & FicDET & " AND TIP" & FicCAB & " = TIP" & FicDET & " AND NUM" & FicCAB & " = " & Prefi & FicDET & " WHERE " & Quita_and(Where_TipDet) & Construct(FecIni & ":" & FecFin, "FEC" & FicCAB, "F", False) & Where_Tip
            Datos.Sql(SQL, "", False, True)
            ' Where already holds the date, type and conditions, so the headers updated are the
            ' ones counted above.
            SQL = "UPDATE " & FicCAB & " SET EST" & FicCAB & " = 'P' " & Where
            Datos.Sql(SQL, "", False, True)
        End If

    End Sub

    ''' <summary>
    ''' Reads the primary monitor size, lets Ancho_Pantalla_Deseado and Alto_Pantalla_Deseado
    ''' override it when non-empty, and returns scale factors against 1024x768 multiplied by
    ''' CorrFuenteX and CorrFuenteY; at 1920x1080 with both corrections at 1 it gives 1.875 and
    ''' 1.40625.
    ''' </summary>
    Private Sub Mi_Resolucion(ByRef ResX As Double, ByRef ResY As Double)
        Dim altura As Integer
        Dim altobar As Integer
        Dim SizeScreenBarras As Drawing.Size = System.Windows.Forms.SystemInformation.PrimaryMonitorSize

        ' Despite their names, altobar takes the height and altura the width.
        altobar = SizeScreenBarras.Height
        altura = SizeScreenBarras.Width

        Ancho_Pantalla = altura
        Alto_Pantalla = altobar

        If Ancho_Pantalla_Deseado <> "" Then
            Ancho_Pantalla = CInt(Ancho_Pantalla_Deseado)
        End If
        If Alto_Pantalla_Deseado <> "" Then
            Alto_Pantalla = CInt(Alto_Pantalla_Deseado)
        End If

        ' Panoramica is always reset to False here.
        Panoramica = False
        ResX = Ancho_Pantalla / 1024
        ResY = Alto_Pantalla / 768
        ' por si se queda pequeño las letras, resolucion extra
        ResX = ResX * CorrFuenteX
        ResY = ResY * CorrFuenteY
    End Sub

    Public Function Fuentes_Ampliadas() As Boolean
        ' Only an icon size of exactly 40 by 40 counts as enlarged fonts.
        If System.Windows.Forms.SystemInformation.IconSize.Width = 40 And System.Windows.Forms.SystemInformation.IconSize.Height = 40 Then
            Return True
        Else
            Return False
        End If
    End Function

    ' Funciones de adaptacion de componentes a diferentes resoluciones
    Public Function Resolu(ByVal Tama As String, ByVal XoY As String, ByVal PantaX As Integer, ByVal PantaY As Integer, ByVal Objeto As String) As Single
        Dim VFuente As Double

        VFuente = Valor(Tama)
        If Glo_Pda Then
            Resolu = CSng(VFuente)
        Else
            If XoY = "X" Then
                ' The empty branch leaves BOTFONTSIZE unscaled on the X axis when Version11 holds.
                If Version11("") And Objeto = "BOTFONTSIZE" Then
                Else
                    VFuente = VFuente * ResolucionX
                End If

                ' Only objects whose name contains FONTSIZE or NOFUENTESGRANDES keep the font
                ' correction; any other size is divided back by CorrFuenteX, so with ResolucionX
                ' 1.5 and CorrFuenteX 1.2 a "100" becomes 125.
                If InStr(Objeto, "FONTSIZE") = 0 And InStr(Objeto, "NOFUENTESGRANDES") = 0 Then
                    VFuente = VFuente / CorrFuenteX
                End If


                ' Forms, tabs and grids with ResolucionX at 1 and PantaX below 768 are enlarged by
                ' about a third: 100 becomes 133.34.
                If (Objeto = "FORMSIZE" Or Objeto = "TABSIZE" Or Objeto = "GRIDSIZE") And ResolucionX = 1 And PantaX < 768 Then
                    VFuente = VFuente * 1.3334
                End If

            End If
            If XoY = "Y" Then
                VFuente = VFuente * ResolucionY
                If InStr(Objeto, "FONTSIZE") = 0 And InStr(Objeto, "NOFUENTESGRANDES") = 0 Then
                    VFuente = VFuente / CorrFuenteY
                End If
            End If
            ' Logs form sizes through Depura with both the input and the result.
            If Objeto = "FORMSIZE" Then
                Depura("DEPURATXT TAMA = " & Tama & " XOY=" & XoY & "  PANTAX=" & PantaX & "  PANTAY=" & PantaY & " WTAMA->" & VFuente, False)
            End If
            Resolu = CSng(VFuente)
        End If
    End Function

    ''' <summary>
    ''' Ignores ResolucionX/Y, the screen sizes and Objeto, scaling only by the font correction and
    ''' 0.8; "100" with CorrFuenteY 1 gives 80 on Y.
    ''' </summary>
    Public Function Resolu_V10(ByVal Tama As String, ByVal XoY As String, ByVal PantaX As Integer, ByVal PantaY As Integer, ByVal Objeto As String) As Single
        Dim VFuente As Double
        VFuente = Valor(Tama)
        If XoY = "X" Then
            VFuente = VFuente * CorrFuenteX * 0.8
        End If
        If XoY = "Y" Then
            VFuente = VFuente * CorrFuenteY * 0.8
        End If
        Resolu_V10 = CSng(VFuente)
    End Function

    Public Panoramica As Boolean         ' PARA LA RESOLUCION CUANDO ES 720X...

End Module
