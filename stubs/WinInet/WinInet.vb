' Stand-in for the FTP functions of the Windows internet library (wininet.dll: InternetOpen,
' InternetConnect, FtpGetFile, ...), which FtpBraletro.vb calls without declaring them and which can't be
' had here. A module in the global namespace, so the program's unqualified calls bind to it. The FTP work
' is done by the framework's FtpWebRequest. Abiertos are Integers; a failing function returns 0/False and
' leaves its error code where Err.LastDllError reads it, as the DLL does.
'
' Setting PRINEREX_FTP (environment variable) = "host[:port]": the FTP server that every InternetConnect
' reaches, whatever server name the program passes (the names in the code are never contacted). With no
' setting, InternetConnect fails with ERROR_INTERNET_NAME_NOT_RESOLVED and nothing is contacted.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices

Namespace Global

Public Module WinInet_Dll

    Public Const INTERNET_SERVICE_FTP As Integer = 1
    Public Const ERROR_NO_MORE_FILES As Integer = 18
    Public Const ERROR_INTERNET_EXTENDED_ERROR As Integer = 12003
    Public Const MAX_PATH As Integer = 260

    Public Structure WIN32_FIND_DATA
        Public dwFileAttributes As Integer
        Public cFileName As String
    End Structure

    Private Const ERROR_FILE_NOT_FOUND As Integer = 2
    Private Const ERROR_INVALID_HANDLE As Integer = 6
    Private Const ERROR_FILE_EXISTS As Integer = 80
    Private Const ERROR_INTERNET_NAME_NOT_RESOLVED As Integer = 12007
    Private Const ERROR_INTERNET_LOGIN_FAILURE As Integer = 12015
    Private Const ERROR_INTERNET_CANNOT_CONNECT As Integer = 12029
    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Private Const INTERNET_FLAG_PASSIVE As Integer = &H8000000
    Private Const FTP_TRANSFER_TYPE_ASCII As Integer = 1

    ''' <summary>An FTP session opened by InternetConnect; Carpeta is its current remote folder.</summary>
    Private Class Conexion
        Public Servidor As String
        Public Puerto As Integer
        Public Credenciales As NetworkCredential
        Public Pasivo As Boolean
        Public Carpeta As String
    End Class

    ''' <summary>The entries still to be handed out by InternetFindNextFile.</summary>
    Private Class Busqueda
        Public Entradas As New Queue(Of WIN32_FIND_DATA)
    End Class

    Private ReadOnly Abiertos As New Dictionary(Of Integer, Object)
    Private Ultimo_Handle As Integer
    Private Ultima_Respuesta As String = ""
    Private Ultimo_Codigo As Integer

    Public Function InternetOpen(ByVal sAgent As String, ByVal lAccessType As Integer, ByVal sProxyName As String,
                                 ByVal sProxyBypass As String, ByVal lFlags As Integer) As Integer
        Return Nuevo_Handle(sAgent)
    End Function

    ''' <summary>
    ''' Logs in to the FTP server of the setting PRINEREX_FTP (port 0 means 21) and returns the session
    ''' handle, or 0 when the login or the connection fails.
    ''' </summary>
    Public Function InternetConnect(ByVal hInternetSession As Integer, ByVal sServerName As String, ByVal nServerPort As Integer,
                                    ByVal sUsername As String, ByVal sPassword As String, ByVal lService As Integer,
                                    ByVal lFlags As Integer, ByVal lContext As Integer) As Integer
        If Not Abiertos.ContainsKey(hInternetSession) Then Return Falla(ERROR_INVALID_HANDLE)
        Dim Destino As String = Environment.GetEnvironmentVariable("PRINEREX_FTP")
        If String.IsNullOrEmpty(Destino) Then Return Falla(ERROR_INTERNET_NAME_NOT_RESOLVED)
        Dim C As New Conexion
        Dim Partes() As String = Destino.Split(":"c)
        C.Servidor = Partes(0)
        C.Puerto = If(Partes.Length > 1, CInt(Partes(1)), If(nServerPort = 0, 21, nServerPort))
        C.Credenciales = New NetworkCredential(If(sUsername, ""), If(sPassword, ""))
        C.Pasivo = (lFlags And INTERNET_FLAG_PASSIVE) <> 0
        C.Carpeta = "/"
        ' The session starts in the login folder, as wininet's does.
        Dim Respuesta As String = Orden(C, Nothing, WebRequestMethods.Ftp.PrintWorkingDirectory, True)
        If Respuesta Is Nothing Then Return 0
        Dim I As Integer = Respuesta.IndexOf(""""c)
        Dim J As Integer = If(I >= 0, Respuesta.IndexOf(""""c, I + 1), -1)
        If J > I + 1 Then C.Carpeta = Respuesta.Substring(I + 1, J - I - 1)
        Return Nuevo_Handle(C)
    End Function

    Public Function FtpSetCurrentDirectory(ByVal hFtpSession As Integer, ByVal lpszDirectory As String) As Boolean
        Dim C As Conexion = Sesion(hFtpSession)
        If C Is Nothing Then Return False
        Dim Carpeta As String = Ruta(C, lpszDirectory)
        ' Listing the folder is what proves it exists (the server changes into it first).
        If Orden(C, Carpeta, WebRequestMethods.Ftp.ListDirectory, True) Is Nothing Then Return False
        C.Carpeta = Carpeta
        Return True
    End Function

    Public Function FtpCreateDirectory(ByVal hFtpSession As Integer, ByVal lpszDirectory As String) As Boolean
        Dim C As Conexion = Sesion(hFtpSession)
        If C Is Nothing Then Return False
        Return Orden(C, Ruta(C, lpszDirectory), WebRequestMethods.Ftp.MakeDirectory, False) IsNot Nothing
    End Function

    Public Function FtpGetFile(ByVal hFtpSession As Integer, ByVal lpszRemoteFile As String, ByVal lpszNewFile As String,
                               ByVal fFailIfExists As Boolean, ByVal dwFlagsAndAttributes As Integer,
                               ByVal dwFlags As Integer, ByVal dwContext As Integer) As Boolean
        Dim C As Conexion = Sesion(hFtpSession)
        If C Is Nothing Then Return False
        If fFailIfExists AndAlso File.Exists(lpszNewFile) Then Return Falla(ERROR_FILE_EXISTS) <> 0
        Dim Peticion As FtpWebRequest = Nueva_Peticion(C, Ruta(C, lpszRemoteFile), WebRequestMethods.Ftp.DownloadFile, False)
        Peticion.UseBinary = (dwFlags And 3) <> FTP_TRANSFER_TYPE_ASCII
        Try
            Using Respuesta As FtpWebResponse = CType(Peticion.GetResponse(), FtpWebResponse),
                  Origen As Stream = Respuesta.GetResponseStream(),
                  Destino As New FileStream(lpszNewFile, FileMode.Create, FileAccess.Write)
                Origen.CopyTo(Destino)
                Guarda_Respuesta(Respuesta)
            End Using
            Return True
        Catch ex As WebException
            Return Falla_Web(ex, False) <> 0
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            ' The local file can't be written: ERROR_PATH_NOT_FOUND or ERROR_ACCESS_DENIED.
            Return Falla(If(TypeOf ex Is DirectoryNotFoundException, 3, 5)) <> 0
        End Try
    End Function

    Public Function FtpPutFile(ByVal hFtpSession As Integer, ByVal lpszLocalFile As String, ByVal lpszRemoteFile As String,
                               ByVal dwFlags As Integer, ByVal dwContext As Integer) As Boolean
        Dim C As Conexion = Sesion(hFtpSession)
        If C Is Nothing Then Return False
        If Not File.Exists(lpszLocalFile) Then Return Falla(ERROR_FILE_NOT_FOUND) <> 0
        Dim Peticion As FtpWebRequest = Nueva_Peticion(C, Ruta(C, lpszRemoteFile), WebRequestMethods.Ftp.UploadFile, False)
        Peticion.UseBinary = (dwFlags And 3) <> FTP_TRANSFER_TYPE_ASCII
        Try
            Using Origen As New FileStream(lpszLocalFile, FileMode.Open, FileAccess.Read)
                Using Destino As Stream = Peticion.GetRequestStream()
                    Origen.CopyTo(Destino)
                End Using
            End Using
            Using Respuesta As FtpWebResponse = CType(Peticion.GetResponse(), FtpWebResponse)
                Guarda_Respuesta(Respuesta)
            End Using
            Return True
        Catch ex As WebException
            Return Falla_Web(ex, False) <> 0
        End Try
    End Function

    Public Function FtpDeleteFile(ByVal hFtpSession As Integer, ByVal lpszFileName As String) As Boolean
        Dim C As Conexion = Sesion(hFtpSession)
        If C Is Nothing Then Return False
        Return Orden(C, Ruta(C, lpszFileName), WebRequestMethods.Ftp.DeleteFile, False) IsNot Nothing
    End Function

    Public Function FtpRenameFile(ByVal hFtpSession As Integer, ByVal lpszExisting As String, ByVal lpszNew As String) As Boolean
        Dim C As Conexion = Sesion(hFtpSession)
        If C Is Nothing Then Return False
        Dim Origen As String = Ruta(C, lpszExisting)
        Dim Peticion As FtpWebRequest = Nueva_Peticion(C, Origen, WebRequestMethods.Ftp.Rename, False)
        ' The new name is sent relative to the folder of the old one, or as a full path.
        Dim Nuevo As String = Ruta(C, lpszNew)
        Dim Carpeta_Origen As String = Origen.Substring(0, Origen.LastIndexOf("/"c) + 1)
        Peticion.RenameTo = If(Nuevo.StartsWith(Carpeta_Origen) AndAlso Nuevo.IndexOf("/"c, Carpeta_Origen.Length) < 0,
                               Nuevo.Substring(Carpeta_Origen.Length), Nuevo)
        Return Ejecuta(Peticion, False) IsNot Nothing
    End Function

    ''' <summary>
    ''' Lists the current remote folder (entries whose name fits the pattern) and hands out the first
    ''' entry; 0 with ERROR_NO_MORE_FILES when there is none.
    ''' </summary>
    Public Function FtpFindFirstFile(ByVal hFtpSession As Integer, ByVal lpszSearchFile As String,
                                     ByRef lpFindFileData As WIN32_FIND_DATA, ByVal dwFlags As Integer,
                                     ByVal dwContext As Integer) As Integer
        Dim C As Conexion = Sesion(hFtpSession)
        If C Is Nothing Then Return 0
        Dim Carpeta As String = C.Carpeta
        Dim Patron As String = If(String.IsNullOrEmpty(lpszSearchFile), "*", lpszSearchFile.Replace("\"c, "/"c))
        If Patron.Contains("/") Then
            Carpeta = Ruta(C, Patron.Substring(0, Patron.LastIndexOf("/"c) + 1))
            Patron = Patron.Substring(Patron.LastIndexOf("/"c) + 1)
        End If
        If Patron = "*.*" OrElse Patron = "" Then Patron = "*"
        Dim Listado As String = Orden(C, Carpeta, WebRequestMethods.Ftp.ListDirectoryDetails, True)
        If Listado Is Nothing Then Return 0
        Dim B As New Busqueda
        For Each Linea As String In Listado.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim E As WIN32_FIND_DATA = Entrada(Linea)
            If E.cFileName <> "" AndAlso E.cFileName <> "." AndAlso E.cFileName <> ".." AndAlso
               LCase(E.cFileName) Like LCase(Patron) Then B.Entradas.Enqueue(E)
        Next
        If B.Entradas.Count = 0 Then Return Falla(ERROR_NO_MORE_FILES)
        lpFindFileData = B.Entradas.Dequeue()
        Return Nuevo_Handle(B)
    End Function

    Public Function InternetFindNextFile(ByVal hFind As Integer, ByRef lpvFindData As WIN32_FIND_DATA) As Boolean
        Dim B As Busqueda = Nothing
        If Not Abiertos.ContainsKey(hFind) OrElse Not TypeOf Abiertos(hFind) Is Busqueda Then Return Falla(ERROR_INVALID_HANDLE) <> 0
        B = CType(Abiertos(hFind), Busqueda)
        If B.Entradas.Count = 0 Then Return Falla(ERROR_NO_MORE_FILES) <> 0
        lpvFindData = B.Entradas.Dequeue()
        Return True
    End Function

    ''' <summary>
    ''' The last reply of the FTP server: its code in lpdwError and its text in lpszBuffer (when a buffer
    ''' is passed); lpdwBufferLength gets the length of the text.
    ''' </summary>
    Public Function InternetGetLastResponseInfo(ByRef lpdwError As Integer, ByRef lpszBuffer As String,
                                                ByRef lpdwBufferLength As Integer) As Boolean
        lpdwError = Ultimo_Codigo
        lpdwBufferLength = Ultima_Respuesta.Length
        If Not String.IsNullOrEmpty(lpszBuffer) Then lpszBuffer = Ultima_Respuesta
        Return True
    End Function

    Public Function InternetCloseHandle(ByVal hInet As Integer) As Boolean
        If Not Abiertos.Remove(hInet) Then Return Falla(ERROR_INVALID_HANDLE) <> 0
        Return True
    End Function

    ' ---------------------------------------------------------------------------------------------

    Private Function Nuevo_Handle(ByVal Objeto As Object) As Integer
        Ultimo_Handle += 1
        Abiertos(Ultimo_Handle) = Objeto
        Return Ultimo_Handle
    End Function

    Private Function Sesion(ByVal H As Integer) As Conexion
        If Abiertos.ContainsKey(H) AndAlso TypeOf Abiertos(H) Is Conexion Then Return CType(Abiertos(H), Conexion)
        Falla(ERROR_INVALID_HANDLE)
        Return Nothing
    End Function

    ''' <summary>A remote path made absolute against the session's current folder ("\" counts as "/").</summary>
    Private Function Ruta(ByVal C As Conexion, ByVal Nombre As String) As String
        Dim P As String = If(Nombre, "").Replace("\"c, "/"c)
        If Not P.StartsWith("/") Then P = C.Carpeta.TrimEnd("/"c) & "/" & P
        Dim Partes As New List(Of String)
        For Each Parte As String In P.Split("/"c)
            If Parte = "" OrElse Parte = "." Then Continue For
            If Parte = ".." Then
                If Partes.Count > 0 Then Partes.RemoveAt(Partes.Count - 1)
            Else
                Partes.Add(Parte)
            End If
        Next
        Return "/" & String.Join("/", Partes)
    End Function

    ''' <summary>A request on an absolute remote path, or on the login folder when Camino is Nothing.</summary>
    Private Function Nueva_Peticion(ByVal C As Conexion, ByVal Camino As String, ByVal Metodo As String, ByVal Es_Carpeta As Boolean) As FtpWebRequest
        Dim Direccion As String = "ftp://" & C.Servidor & ":" & C.Puerto & "/"
        If Camino IsNot Nothing Then
            ' %2F makes the path absolute instead of relative to the login folder.
            Dim Partes As New List(Of String)
            For Each Parte As String In Camino.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
                Partes.Add(Uri.EscapeDataString(Parte))
            Next
            Direccion &= "%2F" & String.Join("/", Partes)
            If Es_Carpeta AndAlso Partes.Count > 0 Then Direccion &= "/"
        End If
        Dim Peticion As FtpWebRequest = CType(WebRequest.Create(New Uri(Direccion)), FtpWebRequest)
        Peticion.Method = Metodo
        Peticion.Credentials = C.Credenciales
        Peticion.UsePassive = C.Pasivo
        Return Peticion
    End Function

    ''' <summary>Runs one FTP command; its reply text (or listing), or Nothing when it failed.</summary>
    Private Function Orden(ByVal C As Conexion, ByVal Camino As String, ByVal Metodo As String, ByVal Es_Carpeta As Boolean) As String
        Return Ejecuta(Nueva_Peticion(C, Camino, Metodo, Es_Carpeta), Metodo = WebRequestMethods.Ftp.PrintWorkingDirectory)
    End Function

    Private Function Ejecuta(ByVal Peticion As FtpWebRequest, ByVal Es_Conexion As Boolean) As String
        Try
            Using Respuesta As FtpWebResponse = CType(Peticion.GetResponse(), FtpWebResponse)
                Dim Texto As String
                Using Lector As New StreamReader(Respuesta.GetResponseStream())
                    Texto = Lector.ReadToEnd()
                End Using
                Guarda_Respuesta(Respuesta)
                If Peticion.Method = WebRequestMethods.Ftp.ListDirectoryDetails Then Return Texto
                Return Respuesta.StatusDescription
            End Using
        Catch ex As WebException
            Falla_Web(ex, Es_Conexion)
            Return Nothing
        End Try
    End Function

    Private Sub Guarda_Respuesta(ByVal Respuesta As FtpWebResponse)
        Ultimo_Codigo = CInt(Respuesta.StatusCode)
        Ultima_Respuesta = If(Respuesta.StatusDescription, "")
    End Sub

    ''' <summary>
    ''' A refused command gives ERROR_INTERNET_EXTENDED_ERROR with the server's reply kept for
    ''' InternetGetLastResponseInfo (a refused login, ERROR_INTERNET_LOGIN_FAILURE); no reply at all
    ''' gives ERROR_INTERNET_CANNOT_CONNECT.
    ''' </summary>
    Private Function Falla_Web(ByVal ex As WebException, ByVal Es_Conexion As Boolean) As Integer
        Dim Respuesta As FtpWebResponse = TryCast(ex.Response, FtpWebResponse)
        If Respuesta Is Nothing Then
            Ultimo_Codigo = 0
            Ultima_Respuesta = ex.Message
            Return Falla(ERROR_INTERNET_CANNOT_CONNECT)
        End If
        Guarda_Respuesta(Respuesta)
        If Respuesta.StatusCode = FtpStatusCode.NotLoggedIn Then Return Falla(ERROR_INTERNET_LOGIN_FAILURE)
        Return Falla(ERROR_INTERNET_EXTENDED_ERROR)
    End Function

    ''' <summary>Leaves Codigo where Err.LastDllError (Marshal.GetLastWin32Error) reads it; returns 0.</summary>
    Private Function Falla(ByVal Codigo As Integer) As Integer
        GetType(Marshal).GetMethod("SetLastWin32Error", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {Codigo})
        Return 0
    End Function

    ''' <summary>One line of a Unix-style LIST reply: "drwxr-xr-x 2 u g 4096 Jan 01 10:00 name".</summary>
    Private Function Entrada(ByVal Linea As String) As WIN32_FIND_DATA
        Dim E As New WIN32_FIND_DATA
        Dim Partes() As String = Linea.Split(New Char() {" "c}, 9, StringSplitOptions.RemoveEmptyEntries)
        If Partes.Length = 9 Then
            E.cFileName = Partes(8)
            E.dwFileAttributes = If(Linea.StartsWith("d"), FILE_ATTRIBUTE_DIRECTORY, FILE_ATTRIBUTE_NORMAL)
        ElseIf Partes.Length = 4 AndAlso Partes(2) = "<DIR>" Then
            E.cFileName = Partes(3)
            E.dwFileAttributes = FILE_ATTRIBUTE_DIRECTORY
        Else
            E.cFileName = Partes(Partes.Length - 1)
            E.dwFileAttributes = FILE_ATTRIBUTE_NORMAL
        End If
        Return E
    End Function

End Module

End Namespace
