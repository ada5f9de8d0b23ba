' Maintenance helpers: one deletes three fixed folders under zact7, and the other chooses which
' screen refreshes its semaphores.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Logging
Imports Microsoft.Win32
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.ServiceProcess
Imports SigPlusNET
Imports Prinerex.SigPlus
Imports Gma.QrCodeNet.Encoding
Imports Prinerex.ROBLE
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Runtime.CompilerServices
Imports EpelOcx

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


#Region " Rutinas, funciones y eventos asociados con el mantenimiento de datos"

    Private Sub Borra_Zact7()
        ' Errors are ignored so that a missing folder or a locked file does not stop the remaining
        ' deletions.
        On Error Resume Next
        ' Files are deleted first because RmDir only removes an empty folder.
        Kill(Glo_PathSinEmp + "zact7\ayuda-7\*.*")
        RmDir(Glo_PathSinEmp + "zact7\ayuda-7")

        Kill(Glo_PathSinEmp + "zact7\braletro-s7\*.*")
        RmDir(Glo_PathSinEmp + "zact7\braletro-s7")

        Kill(Glo_PathSinEmp + "zact7\wsofys-7\*.*")
        RmDir(Glo_PathSinEmp + "zact7\wsofys-7")

        On Error GoTo 0
        Err.Clear()
    End Sub

    Private Sub Actua_Sema()
        Dim IdForm As Int16
        Try
            IdForm = CShort(IForm(Pantalla_Inicial))
        Catch ex As Exception
            ' Only error 5 maps to -1; any other error leaves IdForm at 0.
            If Err.Number = 5 Then
                IdForm = -1
            End If
        End Try

        ' Falls back to this form's own screen when the initial screen is unavailable or lacks the
        ' ACTUASEM button but this form has it.
        If (IdForm = -1 OrElse Not Forms(IdForm).Panta.Existe_Boton("ACTUASEM")) And Existe_Boton("ACTUASEM") Then
            IdForm = IdPantalla
        End If

        If IdForm <> -1 Then
            Forms(IdForm).Panta.Actualiza_Semaforos()
        End If
    End Sub

#End Region

End Class
