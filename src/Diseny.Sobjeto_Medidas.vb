' Part of the Diseny form that holds the Sobjeto record for each designed control and handles the
' buttons and options that edit the selected control. The handlers use the shared TipoControl,
' NombreControl and Pantalla to know which control is being edited, and find its record in Objetos
' through Busca_Objeto. They mark the record modified so that Pend_Grabar counts unsaved objects.
' Position and size edits go into the LBL, TXT or BOT editor boxes and are then applied through
' Mueve and Tamaño. The AmedidaS and AmedidaN handlers keep the Amed flag and the three warning
' texts in step.
Partial Public Class Diseny
    Inherits Form

    ''' <summary>
    ''' One record per designed control. Modificado shows the record has already been counted in
    ''' Pend_Grabar, and Amed is set from the AmedidaS/AmedidaN options.
    ''' </summary>
    Structure Sobjeto
        Public Nombre As String
        Public NombreOk As String
        Public Pantalla As String
        Public Modificado As Boolean
        Public Caption As String
        Public PosX As Integer
        Public PosY As Integer
        Public TamX As Integer
        Public TamY As Integer
        Public Text As String
        Public VisSN As Boolean
        Public Defecto As String
        Public Orden As String
        Public Col As String
        Public Cof As String
        Public Act As String
        Public Fno As String
        Public Fti As String
        Public Fta As Double
        Public Tab As String
        Public Amed As Boolean
        Public AnchoPanta As Integer
        Public AltoPanta As Integer
        Public EstFrm As String
    End Structure

    '*****************************************************************************************
    Private Sub PegarPosXTamX_Click(sender As Object, e As EventArgs) Handles PegarPosXTamX.Click
        ' These default to "0", so if TipoControl is not LBL, TXT or BOT, Mueve and Tamaño get
        ' zero vertical position and height while the copied horizontal values are still applied.
        Dim PosY As String = "0"
        Dim TamY As String = "0"
        Select Case TipoControl
            Case "LBL"
                LblHor.Text = CopiaPosX
                PosY = LblVer.Text
                LblThor.Text = CopiaTamX
                TamY = LblTver.Text
            Case "TXT"
                TxtHor.Text = CopiaPosX
                PosY = TxtVer.Text
                TxtThor.Text = CopiaTamX
                TamY = TxtTver.Text
            Case "BOT"
                BotHor.Text = CopiaPosX
                PosY = BotVer.Text
                BotThor.Text = CopiaTamX
                TamY = BotTver.Text
        End Select
        ' Only horizontal position and width come from the copy. The vertical values are kept from
        ' the current editor boxes.
        Mueve(CopiaPosX, PosY, True)
        Tamaño(CopiaTamX, TamY)
    End Sub

    '*****************************************************************************************
    Private Sub CalcLblThor_Click(sender As Object, e As EventArgs) Handles CalcLblThor.Click
        ' Estimates the width as 7 per character of the label text, so a 6-character text gives
        ' 42. The number becomes text in the box and is passed to Tamaño with the current height.
        LblThor.Text = 7 * Len(LblTexto.Text)
        Tamaño(LblThor.Text, LblTver.Text)
    End Sub

    '*****************************************************************************************
    Private Sub AmedidaS_CheckedChanged(sender As Object, e As EventArgs) Handles AmedidaS.CheckedChanged
        ' Nothing happens while Activando is True or when no control type is selected.
        If Activando = True Then
            Exit Sub
        End If
        If TipoControl = "" Then
            Exit Sub
        End If
        Dim Indice As Short = Busca_Objeto(Pantalla, NombreControl)
        ' Only a positive index is handled, so a 0 from Busca_Objeto changes nothing.
        If Indice > 0 Then
            ' Each object is counted once, since Modificado stays True afterwards. From the 21st
            ' pending object on, each newly counted object shows the warning.
            If Objetos(Indice).Modificado = False Then
                Objetos(Indice).Modificado = True
                Pend_Grabar = Pend_Grabar + 1
                If Pend_Grabar > 20 Then
                    MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
                End If
            End If
            If AmedidaS.Checked = True Then
                Objetos(Indice).Amed = True
                TxtAviso.Text = "*** A MEDIDA CFGPRE ***"
                LblAviso.Text = "*** A MEDIDA CFGPRE ***"
                BotAviso.Text = "*** A MEDIDA CFGPRE ***"
            Else
                Objetos(Indice).Amed = False
                TxtAviso.Text = ""
                LblAviso.Text = ""
                BotAviso.Text = ""
            End If
        End If
    End Sub

    '*****************************************************************************************
    Private Sub AmedidaN_CheckedChanged(sender As Object, e As EventArgs) Handles AmedidaN.CheckedChanged
        If Activando = True Then
            Exit Sub
        End If
        If TipoControl = "" Then
            Exit Sub
        End If
        Dim Indice As Short = Busca_Objeto(Pantalla, NombreControl)
        If Indice > 0 Then
            If Objetos(Indice).Modificado = False Then
                Objetos(Indice).Modificado = True
                Pend_Grabar = Pend_Grabar + 1
                If Pend_Grabar > 20 Then
                    MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
                End If
            End If
            ' This mirrors AmedidaS with the meaning reversed. Checked here clears Amed and the
            ' warnings, and unchecked sets Amed and shows them.
            If AmedidaN.Checked = True Then
                Objetos(Indice).Amed = False
                TxtAviso.Text = ""
                LblAviso.Text = ""
                BotAviso.Text = ""
            Else
                Objetos(Indice).Amed = True
                TxtAviso.Text = "*** A MEDIDA CFGPRE ***"
                LblAviso.Text = "*** A MEDIDA CFGPRE ***"
                BotAviso.Text = "*** A MEDIDA CFGPRE ***"
            End If
        End If
    End Sub

End Class
