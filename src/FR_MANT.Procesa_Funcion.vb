' Routes a command string to the code that evaluates it. Empty input returns empty. One pair of
' surrounding parentheses is stripped, and a "BOT-" prefix is rewritten as a "FUN-EJECUTABOT="
' call. Text without a "FUN-" prefix is not dispatched; it is returned after field or function
' translation. For FUN- calls, the eleven characters after the prefix form the call key and the
' rest is the argument text. Procesa_Funcion_01 to _05 are then tried in order, each reporting
' through the Desarrollado flag whether it handled the call, and Procesa_Funcion_XX is the last
' resort.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.Reporting.WinForms
Imports Microsoft.VisualBasic.Devices
Imports System.Management
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.Net.WebRequestMethods
Imports System.IO.Ports
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Forms
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports Microsoft.PointOfService
Imports System.Media
Imports System.Security.Cryptography
Imports System.ServiceProcess
'Imports Interop.EpelOcx
Imports Microsoft.Win32
Imports [Select].Pdf
Imports MailKit.Net.Imap
Imports CrystalDecisions.ReportSource
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


#Region "FUNCIONES"
    Function Procesa_Funcion(ByVal LParametros_LLamada As String) As String
        '-------------------------------------------------------------------------------
        'Etapas
        '1: Localizar el tipo de función
        '2: Si viene con indicador %FUN- es una función. se elimina %FUN-
        '   Se lee el indicador de función
        Dim FFuncion As String

        Dim vParam As String
        Dim vLlamada As String
        Dim LFuncion As String

        Dim LResultado As String = ""
        Dim LParametros_LLamada_Pintar As String

        '-----------------------------------------------------
        If LParametros_LLamada = "" Then
            Procesa_Funcion = LResultado
            Exit Function
        End If

        LParametros_LLamada_Pintar = LParametros_LLamada

        ' The closing ")" is removed only when the text also began with "(". For example,
        ' "(FUN-ABCDEFG-HIJ=x)" becomes "FUN-ABCDEFG-HIJ=x".
        If Mid(LParametros_LLamada_Pintar, 1, 1) = "(" Then

            LParametros_LLamada_Pintar = Mid(LParametros_LLamada_Pintar, 2, Len(LParametros_LLamada_Pintar) - 1)
            If Mid(LParametros_LLamada_Pintar, Len(LParametros_LLamada_Pintar), 1) = ")" Then
                LParametros_LLamada_Pintar = Mid(LParametros_LLamada_Pintar, 1, Len(LParametros_LLamada_Pintar) - 1)
            End If
        End If
        '-----------------------------------------------------
        FFuncion = Mid(LParametros_LLamada_Pintar, 1, 4)

        If FFuncion = "BOT-" Then
            ' Trace: "BOT-X" becomes "FUN-EJECUTABOT=X". vLlamada then takes characters 5 to 15,
            ' "EJECUTABOT=", and LFuncion takes "X" from character 16 onward.
            LParametros_LLamada_Pintar = "FUN-EJECUTABOT=" & Mid(LParametros_LLamada_Pintar, 5, Len(LParametros_LLamada_Pintar))
            LFuncion = RTrim(Mid(LParametros_LLamada_Pintar, 16, Len(LParametros_LLamada_Pintar)))
            vLlamada = Mid(LParametros_LLamada_Pintar, 5, 11)
        Else

            ' The translation branches test the original LParametros_LLamada, parentheses
            ' included, not the stripped copy. "!" or "@" anywhere wins over an embedded "FUN-"
            ' and goes to Traduce_Campos, and text with neither is returned unchanged.
            If FFuncion <> "FUN-" Then
                If InStr(LParametros_LLamada, "!") > 0 Or InStr(LParametros_LLamada, "@") > 0 Then
                    LResultado = Traduce_Campos(LParametros_LLamada, False)
                ElseIf InStr(LParametros_LLamada, "FUN-") > 0 Then

                    LResultado = Traduce_Funciones(LParametros_LLamada)
                Else
                    LResultado = LParametros_LLamada
                End If

                Procesa_Funcion = LResultado
                Exit Function
            End If
            LFuncion = RTrim(Mid(LParametros_LLamada_Pintar, 16, Len(LParametros_LLamada_Pintar)))
            vLlamada = Mid(LParametros_LLamada_Pintar, 5, 11)

            ' A key passes when it starts with "XXX-XXX", or when it is exactly eleven characters
            ' ending in "=". Mid returns fewer characters on short input, which is why the length
            ' is checked. A bad key is only reported, as a message box when no task is running and
            ' always as a debug line, and dispatch still goes ahead.
            If Mid(vLlamada, 1, 7) <> "XXX-XXX" And (Len(vLlamada) <> 11 Or Mid(vLlamada, Len(vLlamada), 1) <> "=") Then
                If Not Ejecutando_Tarea Then
                    MsgBox("*** AVISO IMPORTANTE ****: Instrucción errónea " & vbCrLf & vbCrLf & LParametros_LLamada_Pintar, MsgBoxStyle.Critical)
                    Depura("*** AVISO IMPORTANTE ****: Instrucción errónea " & LParametros_LLamada_Pintar, False)
                Else
                    Depura("*** AVISO IMPORTANTE ****: Instrucción errónea " & LParametros_LLamada_Pintar, False)
                End If
            End If
        End If

        ' Calls are logged only in development mode with file debugging on. On SQL Server, the
        ' FUN-ACTLIN-DDP and FUN-ACTLIN-DDC calls are left out of this log.
        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
            If Not (SqlServer And (InStr(LParametros_LLamada, "FUN-ACTLIN-DDP") > 0 Or InStr(LParametros_LLamada, "FUN-ACTLIN-DDC") > 0)) Then
                Depura("          Función: " & LParametros_LLamada, False)
            End If
        End If

        ' Desarrollado starts True and is checked after each handler, so a handler that does not
        ' know the key must clear it. The first handler that leaves it True decides the result,
        ' which makes the order of these calls significant.
        Dim Desarrollado As Boolean = True
        LResultado = Procesa_Funcion_01(LParametros_LLamada, LFuncion, vLlamada, Desarrollado)
        If Desarrollado Then
            Procesa_Funcion = LResultado
            Exit Function
        End If

        LResultado = Procesa_Funcion_02(LParametros_LLamada, LFuncion, vLlamada, Desarrollado)
        If Desarrollado Then
            Procesa_Funcion = LResultado
            Exit Function
        End If

        LResultado = Procesa_Funcion_03(LParametros_LLamada, LFuncion, vLlamada, Desarrollado)
        If Desarrollado Then
            Procesa_Funcion = LResultado
            Exit Function
        End If

        LResultado = Procesa_Funcion_04(LParametros_LLamada, LFuncion, vLlamada, Desarrollado)
        If Desarrollado Then
            Procesa_Funcion = LResultado
            Exit Function
        End If


        LResultado = Procesa_Funcion_05(LParametros_LLamada, LFuncion, vLlamada, Desarrollado)
        If Desarrollado Then
            Procesa_Funcion = LResultado
            Exit Function
        End If

        ' The result of this last handler is returned whatever it leaves in Desarrollado.
        LResultado = Procesa_Funcion_XX(LParametros_LLamada, LFuncion, vLlamada, Desarrollado)
        Procesa_Funcion = LResultado
        Exit Function
    End Function

#End Region
End Class
