' Resolves link specifications for a text box and decides whether a link is satisfied.
' Traduce_Enlace strips an optional ",ENLACEn" suffix (n 1–9, default 1), passes the rest to
' Texto, and takes part n of the returned control's En1–En3. Enlace_Ok builds an "ENL_" key from
' that part and reads its text to accept or reject, asking Obliga_Enlace about emptiness under
' NO-OBLIGAB.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports MimeKit.Utils


Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    Private Sub Traduce_Enlace(ByRef Wen1 As String, ByRef Wen2 As String, ByRef Wen3 As String, ByRef Wen4 As String, ByRef Que_Parte As Short, ByRef Txt As MiTextbox)
        Que_Parte = 0

        If InStr(Wen1, ",ENLACE") > 0 Then
            ' Only the first matching digit is used; "X,ENLACE3" leaves Wen1 as "X" and Que_Parte
            ' as 3.
            For I As Short = 1 To 9
                If InStr(Wen1, ",ENLACE" & I) > 0 Then
                    Wen1 = Replace(Wen1, ",ENLACE" & I, "")
                    Que_Parte = I
                    Exit For
                End If
            Next
        End If

        If Que_Parte = 0 Then
            Que_Parte = 1
        End If

        Txt = Texto(Replace(Wen1, "=", ""))

        Dim P As String() = Get_Partes(Txt.En1)
        ' Growing the array keeps P(Que_Parte) in range when the string has fewer parts.
        If UBound(P) < Que_Parte Then
            ReDim Preserve P(Que_Parte)
        End If
        Wen1 = Quita_Parentesis(P(Que_Parte))

        P = Get_Partes(Txt.En2)
        If UBound(P) < Que_Parte Then
            ReDim Preserve P(Que_Parte)
        End If
        Wen2 = Quita_Parentesis(P(Que_Parte))

        P = Get_Partes(Txt.En3)
        If UBound(P) < Que_Parte Then
            ReDim Preserve P(Que_Parte)
        End If
        Wen3 = Quita_Parentesis(P(Que_Parte))

        ' Wen4 is filled only when empty, and En4 is not split by part.
        If Wen4 = "" Then Wen4 = Quita_Parentesis(Txt.En4)
    End Sub
    Private Function Enlace_Ok(ByVal Txt As MiTextbox, ByVal Wen1 As String, ByVal Wen3 As String, ByVal Que_Parte As Short) As Boolean
        Dim P As String() = Get_Campos(Wen1)
        ' A leading "=" marks an indirect reference, so the fields come from part Que_Parte of the
        ' target's En1.
        If Mid(Wen1, 1, 1) = "=" Then
            Traduce_Enlace(Wen1, "", Wen3, "", Que_Parte, Txt)
            Wen1 = Txt.En1
            Dim Q As String() = Get_Partes(Wen1)
            If UBound(Q) < Que_Parte Then
                ReDim Preserve Q(Que_Parte)
            End If
            P = Get_Campos(Q(Que_Parte))
        End If

        ' Part 2, field "ABC" and name "T1" give the key "ENL_2ABC_T1".
        If InStr(Wen3, "NO-OBLIGA") > 0 Or Texto("ENL_" & Que_Parte & P(1) & "_" & Txt.Nombre).Text = "1" Then
            If InStr(Wen3, "NO-OBLIGAB") > 0 AndAlso Texto("ENL_" & Que_Parte & P(1) & "_" & Txt.Nombre).Text = "0" Then
                ' The link passes only when Txt counts as empty.
                Return Obliga_Enlace("NO-OBLIGAB", Txt) = False
            Else
                Return True
            End If
        Else

            Return False
        End If

    End Function
    Private Function Obliga_Enlace(ByVal Obliga As String, ByVal Texto As MiTextbox) As Boolean
        If Obliga = "NO-OBLIGAB" Then
            ' Types other than "A" and "N" are always obligatory.
            If Texto.Tip = "A" AndAlso Nada(Texto.Text, False) Then Return False
            If Texto.Tip = "N" AndAlso Nada(Texto.Text, True) Then Return False
        End If

        Return True
    End Function
End Class
