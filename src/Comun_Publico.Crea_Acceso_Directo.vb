Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Management
Imports System.Security.Cryptography
Imports MimeKit
Imports MailKit.Net
Imports MailKit.Net.Smtp
Imports System.Drawing.Printing.PrinterSettings

Partial Module Comun_Publico


    Public Sub Crea_Acceso_Directo(ByVal shortcutFilePath As String)
        Dim wshShell As Object
        wshShell = CreateObject("WScript.Shell")

        ' Obtén la ubicación de la carpeta de escritorio utilizando SpecialFolders
        Dim shortcutLocation As Object = wshShell.SpecialFolders("Desktop")

        ' El acceso directo lleva el nombre que Main busca al arrancar (Prinerex.lnk)
        Dim shortcut As Object = wshShell.CreateShortcut(shortcutLocation & "\" & Nombre_Fichero(shortcutFilePath))

        ' Define las propiedades del acceso directo
        shortcut.Arguments = ""
        shortcut.Description = "Acceso directo a Prinerex"
        ' AppDrive needs no trailing backslash: "D:" gives "D:\WSOFYS-7\ZENVAVIK.EXE".
        shortcut.TargetPath = AppDrive + "\WSOFYS-7\ZENVAVIK.EXE"
        ' In Windows Script Host, 1 means a normal window.
        shortcut.WindowStyle = 1
        shortcut.WorkingDirectory = AppDrive + "\WSOFYS-7"

        ' Guarda el acceso directo
        shortcut.Save()
    End Sub
End Module
