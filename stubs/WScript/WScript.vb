' Stand-in for the Windows Script Host shell object, CreateObject("WScript.Shell"), which has no COM
' server here. Microsoft.VisualBasic's CreateObject on Mono makes the class whose ProgId fits, looking in
' the calling program and in every .dll/.exe beside it, so this assembly only has to sit in the program's
' folder. Only the members that src/ calls: SpecialFolders and CreateShortcut (Comun_Publico.Crea_Acceso_Directo.vb).
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Global.WScript

    <ProgId("WScript.Shell")>
    Public Class Shell

        ''' <summary>
        ''' The folder of a special-folder name. The desktop of the shell always exists, so it is made
        ''' when this machine has none yet.
        ''' </summary>
        Public Function SpecialFolders(ByVal Nombre As String) As String
            ' Only the desktop is asked for by the program; other names give "", as the shell does
            ' for a name it does not know.
            If LCase(Nombre) <> "desktop" Then Return ""
            Dim Carpeta As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            If Carpeta <> "" AndAlso Not Directory.Exists(Carpeta) Then Directory.CreateDirectory(Carpeta)
            Return Carpeta
        End Function

        ''' <summary>A shortcut object for the given file; nothing is written until its Save.</summary>
        Public Function CreateShortcut(ByVal Fichero As String) As Shortcut
            Return New Shortcut(Fichero)
        End Function
    End Class

    ''' <summary>
    ''' A shell shortcut. Save writes it as a small text file in the desktop-entry form
    ''' ([Desktop Entry], Exec, Path, Comment), which a Linux desktop can open.
    ''' </summary>
    Public Class Shortcut
        Public Property Arguments As String = ""
        Public Property Description As String = ""
        Public Property TargetPath As String = ""
        Public Property WindowStyle As Integer = 1
        Public Property WorkingDirectory As String = ""
        Private ReadOnly Fichero As String

        Public Sub New(ByVal Fichero As String)
            Me.Fichero = Fichero
        End Sub

        Public Sub Save()
            Dim Orden As String = TargetPath
            If Arguments <> "" Then Orden &= " " & Arguments
            Dim Texto As String = "[Desktop Entry]" & vbLf &
                "Type=Application" & vbLf &
                "Name=" & Path.GetFileNameWithoutExtension(Fichero) & vbLf &
                "Comment=" & Description & vbLf &
                "Exec=" & Orden & vbLf &
                "Path=" & WorkingDirectory & vbLf &
                "WindowStyle=" & WindowStyle & vbLf
            File.WriteAllText(Fichero, Texto)
        End Sub
    End Class

End Namespace
